using Mellanix.Core;

namespace Mellanix.Requests
{
    /// <summary>
    /// Asks the lender how much of the requested amount the applicant qualifies for.
    /// </summary>
    public class ApplicationQualifyAmountRequest
    {
        public ApplicationQualifyAmountRequest(Vehicle vehicle, Applicant applicant, string accountId)
        {
            this.vehicle = vehicle;
            this.applicant = applicant;
            this.accountId = accountId;
        }

        public Vehicle vehicle { get; set; }
        public Applicant applicant { get; set; }
        public string accountId { get; set; }
    }
}
