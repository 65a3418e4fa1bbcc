/*
 * Lets the user edit an application request in text boxes and then send it. The constructor fills
 * the boxes from the request. Submit checks the email and the amount first. It then writes every
 * box back into that same request object, which the caller also holds. Finally it posts the
 * request through the processor and shows the reply's message, or the error, in resultLabel.
 */
using System;
using System.Windows.Forms;
using Mellanix.Messages;
using Mellanix.Requests;
using Mellanix.Services;

namespace Mellanix.Forms
{
    /// <summary>
    /// The finance application: the applicant's and the vehicle's fields, filled from the request,
    /// and Submit, which sends them to the lender and shows its answer.
    /// </summary>
    public partial class ApplicationForm : Form
    {
        private readonly TransactionProcessor processor;
        private readonly ApplicationQualifyAmountRequest request;

        public ApplicationForm(TransactionProcessor processor, ApplicationQualifyAmountRequest request)
        {
            // Must run first: it creates the text boxes that the lines below fill, and filling
            // them before it would throw.
            InitializeComponent();
            this.processor = processor;
            this.request = request;
            firstNameTextBox.Text = request.applicant.firstName;
            lastNameTextBox.Text = request.applicant.lastName;
            phoneTextBox.Text = request.applicant.phone;
            emailTextBox.Text = request.applicant.email;
            amountRequestedTextBox.Text = request.applicant.amountRequested;
            yearTextBox.Text = request.vehicle.year;
            mileageTextBox.Text = request.vehicle.mileage;
            vinTextBox.Text = request.vehicle.vin;
        }

        private void submitButton_Click(object sender, EventArgs e)
        {
            // When either check fails, the method returns before copying anything, so the request
            // keeps its earlier values and nothing is sent.
            if (!RegexUtilities.IsValidEmail(emailTextBox.Text))
            {
                resultLabel.Text = "Email is not a valid address.";
                return;
            }
            if (!RegexUtilities.IsNumeric(amountRequestedTextBox.Text))
            {
                resultLabel.Text = "Amount requested is not a number.";
                return;
            }
            // From here on the caller's request object is changed, even if the post below then
            // fails.
            request.applicant.firstName = firstNameTextBox.Text;
            request.applicant.lastName = lastNameTextBox.Text;
            request.applicant.phone = phoneTextBox.Text;
            request.applicant.email = emailTextBox.Text;
            request.applicant.amountRequested = amountRequestedTextBox.Text;
            request.vehicle.year = yearTextBox.Text;
            request.vehicle.mileage = mileageTextBox.Text;
            request.vehicle.vin = vinTextBox.Text;
            try
            {
                // SubmitApplication waits on the HTTP call, so the form does not respond until the
                // lender answers or the call fails.
                TransactionResponse response = processor.SubmitApplication(request);
                resultLabel.Text = response.message;
            }
            catch (Exception exception)
            {
                // Failures of a waited task arrive wrapped in an AggregateException.
                // GetBaseException gives the innermost exception, so the label shows the
                // underlying error's message instead of the wrapper's.
                resultLabel.Text = exception.GetBaseException().Message;
            }
        }
    }
}
