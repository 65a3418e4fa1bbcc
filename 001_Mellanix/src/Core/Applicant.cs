/*
 * Holds an applicant's contact details and requested amount, all as unparsed strings.
 */
namespace Mellanix.Core
{
    public class Applicant
    {
        public string firstName { get; set; }
        public string lastName { get; set; }
        public string phone { get; set; }
        public string email { get; set; }
        public string amountRequested { get; set; }
    }
}
