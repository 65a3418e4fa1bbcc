/*
 * Runs a payment operation in an embedded Chromium browser placed on a caller-supplied form.
 * StartTransaction keeps the request, raises transactionRequested and loads the configured SDK
 * page. When that page finishes loading, the loading handler builds a call to the page's pay or
 * voidOperation function from the stored values and runs it. The page reports back through the
 * bound object by calling webView_Result, which fills ApiTransactionResponse, then stops the
 * browser and clears the flag; load errors take the same closing path.
 */
using System;
using System.Windows.Forms;
using CefSharp;
using CefSharp.WinForms;
using Newtonsoft.Json;
using static ElvoTra.DTO.CoreSettings;
using System.Threading;
using static ElvoTra.DTO.RunTransaction;

namespace ElvoTra.Messages
{
    class PaymentControl
    {
        private string merchantId;
        private string registerId;
        private string locale;
        private Currency currency;
        private string payProxySdkUri;
        private Form parentForm;
        private ChromiumWebBrowser webView;
        /// <summary>
        /// Stays null until webView_Result parses a result, and is set back to null when parsing
        /// fails, so callers read null as no response.
        /// </summary>
        public TransactionResponse ApiTransactionResponse { get; set; }
        private TransactionRequest CurrentTransactionRequest;

        //this flag used to detect if someone use this object to initiate a new transaction just after initialization
        //its very important to check that before showing form and process operation.
        public bool transactionRequested = false;

        /// <summary>
        /// Reads only the SDK address; no browser or form is set up, since CreateUI is run only by
        /// the other constructor.
        /// </summary>
        public PaymentControl()
        {
            payProxySdkUri = Properties.Settings.Default.PayProxySdkUri;
        }
        public PaymentControl(string merchantId, string registerId, Currency currency, Form ownerForm, string locale = "EN-US", int width = 700, int height = 500)
        {
            payProxySdkUri = Properties.Settings.Default.PayProxySdkUri;
            parentForm = ownerForm;
            ApiTransactionResponse = null;
            this.merchantId = merchantId;
            this.registerId = registerId;
            this.locale = locale;
            this.currency = currency;
            CreateUI(width, height);
        }

        private void CreateUI(int width, int height)
        {
            webView = new ChromiumWebBrowser("about:blank");

            // Legacy binding is turned on before registering so the page can reach this object as
            // 'external' without binding it itself; that is how page script calls webView_Result.
            CefSharpSettings.LegacyJavascriptBindingEnabled = true;
            webView.RegisterAsyncJsObject("external", this);
            webView.LoadingStateChanged += WebView_LoadingStateChanged;
            webView.LoadError += WebView_LoadError;
            webView.DownloadHandler = new DownloadHandler();

            parentForm.Controls.Add(webView);
            webView.Dock = DockStyle.Fill;
            parentForm.Visible = false;
            webView.Height = height;
            webView.Width = width;
        }

        /// <summary>
        /// Stores the request before the load starts, because the loading handler reads it once the
        /// page finishes; the result arrives later through webView_Result, not from this call.
        /// </summary>
        public void StartTransaction(TransactionRequest transactionRequest)
        {
            CurrentTransactionRequest = transactionRequest;
            transactionRequested = true;
            LoadPaySDK();
        }

        private void LoadPaySDK()
        {
            webView.Load(payProxySdkUri);
        }

        /// <summary>
        /// Called from page script with the JSON result text. Parses it into
        /// ApiTransactionResponse, then stops the browser. Text that is no transaction response
        /// leaves it null.
        /// </summary>
        public void webView_Result(Object obj)
        {
            try
            {
                ApiTransactionResponse = JsonConvert.DeserializeObject<TransactionResponse>((string)obj);
            }
            catch (Exception)
            {
                ApiTransactionResponse = null;
            }
            Thread.Sleep(500);
            CloseWindow();
        }

        private void WebView_LoadError(object sender, LoadErrorEventArgs e)
        {
            // Aborted, which a cancelled navigation reports, is ignored so that only other
            // failures show the message and close.
            if (e.ErrorCode != CefErrorCode.Aborted)
            {
                System.Windows.MessageBox.Show("Please check that you are connected to the internet and try again", "Error");
                CloseWindow();
            }
        }

        private void WebView_LoadingStateChanged(object sender, LoadingStateChangedEventArgs e)
        {
            //Wait for the Page to finish loading
            if (e.IsLoading == false)
            {
                // The flag keeps the initial about:blank load, and any load after CloseWindow,
                // from running a script.
                if (transactionRequested)
                {
                    string scriptToExecute;
                    switch (CurrentTransactionRequest.TransactionType)
                    {
                        // Sale and refund share pay(), which receives the operation name as its
                        // third argument; only a void also needs the reference code.
                        case OperationType.SALE:
                            scriptToExecute = GetPayOperationScript();
                            break;
                        case OperationType.REFUND:
                            scriptToExecute = GetPayOperationScript();
                            break;
                        case OperationType.VOID:
                            scriptToExecute = GetVoidOperationScript();
                            break;
                        default:
                            scriptToExecute = GetPayOperationScript();
                            break;
                    }
                    webView.ExecuteScriptAsync(scriptToExecute);
                }
            }
        }

        private string GetPayOperationScript()
        {
            // For example a SALE of 1250 cents in USD with merchant M1, register R7 and locale
            // EN-US yields pay('M1','R7','SALE','1250','USD','EN-US'). Enum names and the unsigned
            // amount contain no quotes, so only the free-text values are escaped; a null value
            // becomes '' in the output.
            string builtJsFunction = string.Format("pay('{0}','{1}','{2}','{3}','{4}','{5}')",
                                                                                            EscapeJs(merchantId),
                                                                                            EscapeJs(registerId),
                                                                                            Enum.GetName(typeof(OperationType), CurrentTransactionRequest.TransactionType),
                                                                                            CurrentTransactionRequest.AmountInCents.ToString(),
                                                                                            Enum.GetName(typeof(Currency), currency),
                                                                                            EscapeJs(locale));
            return builtJsFunction;
        }

        private string GetVoidOperationScript()
        {
            // Same argument order as the pay call, with the escaped reference code of the earlier
            // sale added as the seventh argument.
            string builtJsFunction = string.Format("voidOperation('{0}','{1}','{2}','{3}','{4}','{5}','{6}')",
                                                                                            EscapeJs(merchantId),
                                                                                            EscapeJs(registerId),
                                                                                            Enum.GetName(typeof(OperationType), CurrentTransactionRequest.TransactionType),
                                                                                            CurrentTransactionRequest.AmountInCents.ToString(),
                                                                                            Enum.GetName(typeof(Currency), currency),
                                                                                            EscapeJs(locale),
                                                                                            EscapeJs(CurrentTransactionRequest.referenceCode));
            return builtJsFunction;
        }

        private static string EscapeJs(string value)
        {
            if (value == null)
                return null;
            // Backslashes are doubled first so the ones added for quotes and line breaks are not
            // doubled again; O'Neil becomes O\'Neil, keeping the single-quoted argument closed
            // where intended.
            return value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
        }

        /// <summary>
        /// Does not close or hide the form: it stops the browser and clears transactionRequested so
        /// a later load finish runs no script.
        /// </summary>
        private void CloseWindow()
        {
            if (webView != null)
                webView.Stop();
            transactionRequested = false;
        }
    }
}
