namespace ElvoTra.DTO
{
    /// <summary>
    /// Adds UI and currency settings to the terminal identifiers. SetTerminalSettings fills the
    /// inherited MerchantId and RegisterId.
    /// </summary>
    public class CoreSettings:TerminalSettings
    {
        public enum Currency
        {
            CAD = 0,
            USD = 1
        }
        public string IntegrationName { get; set; }

        /// <summary>
        ///     Locale of the UI.
        /// </summary>
        /// <value>
        ///     The locale.
        /// </value>
        public string locale { get; set; }

        /// <summary>
        ///     Currency of the operation.
        /// </summary>
        /// <value>
        ///     The currency.
        /// </value>
        public Currency currency { get; set; }

        /// <summary>
        /// currency keeps CAD, the enum's zero value, unless set.
        /// </summary>
        public CoreSettings()
        {
            IntegrationName = "Contoso Pay";
            locale = "EN-US";
        }

        public void SetTerminalSettings(string merchantId, string registerId, Currency currency)
        {
            MerchantId = merchantId;
            RegisterId = registerId;
            this.currency = currency;
        }

    }
}
