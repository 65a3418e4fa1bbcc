using System.Net.Http;
using Mellanix.Forms;
using Mellanix.Messages;
using Mellanix.Requests;

namespace Mellanix.Services
{
    public class TransactionProcessor
    {
        /// <summary>
        /// Shows the application form, filled from the request, until the user closes it.
        /// </summary>
        public void ShowApplicationForm(ApplicationQualifyAmountRequest request)
        {
            using (ApplicationForm form = new ApplicationForm(this, request))
                form.ShowDialog();
        }

        /// <summary>
        /// Posts the application as JSON to the lender service and returns its answer.
        /// </summary>
        public TransactionResponse SubmitApplication(ApplicationQualifyAmountRequest request)
        {
            var client = new HttpClient();
            client.DefaultRequestHeaders.Add("Accept", "application/json");
            HttpResponseMessage response = client.PostAsJsonAsync(Properties.Settings.Default.ServiceUrl, request).Result;
            return response.Content.ReadAsAsync<TransactionResponse>().Result;
        }
    }
}
