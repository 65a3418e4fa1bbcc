using System;
using System.Linq;
using System.Windows.Forms;
using Mellanix.Core;
using Mellanix.Forms;
using Mellanix.Requests;
using Mellanix.Services;
using StandIn;
using Xunit;

namespace Mellanix.Tests
{
    public class ApplicationFormTests
    {
        /// <summary>
        /// Runs the steps on the application form once it is shown, then closes it.
        /// </summary>
        private static void OnApplicationForm(Action<ApplicationForm> steps)
        {
            // The handler is declared as null first so the lambda can refer to itself when
            // unhooking.
            EventHandler handler = null;
            handler = (sender, e) =>
            {
                ApplicationForm form = Application.OpenForms.OfType<ApplicationForm>().FirstOrDefault();
                // Idle events also fire before the form is open. Returning early keeps the handler
                // hooked until one appears.
                if (form == null)
                    return;
                // The handler unhooks before running the steps, so idle events raised while the
                // steps run cannot start them a second time.
                Application.Idle -= handler;
                steps(form);
                form.Close();
            };
            Application.Idle += handler;
        }

        /// <summary>
        /// The label is read right after the click, so this relies on the click handler setting it
        /// before PerformClick returns.
        /// </summary>
        private static string Submit(ApplicationForm form)
        {
            ((Button)form.Controls["submitButton"]).PerformClick();
            return form.Controls["resultLabel"].Text;
        }

        [Fact]
        public void AFormWithABadFieldIsRefusedAndNotSent()
        {
            ApplicationQualifyAmountRequest request = new ApplicationQualifyAmountRequest(
                new Vehicle { vin = "1HGCM82633A004352" }, new Applicant { email = "dana@example.com", amountRequested = "1000" }, "77");
            string emailAnswer = null, amountAnswer = null;
            OnApplicationForm(form =>
            {
                form.Controls["emailTextBox"].Text = "dana at example";
                emailAnswer = Submit(form);
                form.Controls["emailTextBox"].Text = "dana@example.com";
                form.Controls["amountRequestedTextBox"].Text = "a lot";
                amountAnswer = Submit(form);
            });

            // The handler registered above runs the steps while this call shows the form. The
            // assertions below run only after the form is closed.
            new TransactionProcessor().ShowApplicationForm(request);

            Assert.Equal("Email is not a valid address.", emailAnswer);
            Assert.Equal("Amount requested is not a number.", amountAnswer);
            // "1000" is unchanged, so neither refused submit wrote the bad amount into the
            // request.
            Assert.Equal("1000", request.applicant.amountRequested);
        }

        [Fact]
        public void StartMellanixShowsTheLendersAnswer()
        {
            StandInServer server = new StandInServer(5080);
            server.Start();
            string answer = null;
            OnApplicationForm(form =>
            {
                form.Controls["firstNameTextBox"].Text = "Dana";
                form.Controls["emailTextBox"].Text = "dana@example.com";
                form.Controls["amountRequestedTextBox"].Text = "30000";
                form.Controls["vinTextBox"].Text = "1HGCM82633A004352";
                answer = Submit(form);
            });

            try
            {
                new ComServices().StartMellanix();
            }
            finally
            {
                server.Stop();
            }

            Assert.Equal("Qualified for 25,000.00 of 30,000.00 requested.", answer);
        }
    }
}
