/*
 * Opens the application form by handing the processor a qualify-amount request that is built on
 * each call.
 */
using Mellanix.Services;
using Mellanix.Core;
using Mellanix.Requests;
using Mellanix.Messages;
using System.Windows.Forms;
using System.Net.Http;

namespace Mellanix
{
    public class ComServices
    {
        private TransactionProcessor advangeonProcessor = new TransactionProcessor();
        private TransactionResponse pResponse;

        private Vehicle vehicleForApplication = new Vehicle();
        private Applicant applicantForApplication = new Applicant();

        public void StartMellanix()
        {
            // The request gets its own new Vehicle and Applicant rather than the instances held in
            // the fields, plus the literal "77".
            ApplicationQualifyAmountRequest pRequest = new ApplicationQualifyAmountRequest(new Vehicle(), new Applicant(), "77");
            advangeonProcessor.ShowApplicationForm(pRequest);
        }
    }
}
