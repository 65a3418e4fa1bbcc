/*
 * Holds descriptive fields for one payment terminal as plain strings with no checks; CoreSettings
 * extends it and fills MerchantId and RegisterId.
 */
namespace ElvoTra.DTO
{
    public class TerminalSettings
    {
        public string TerminalID { get; set; }
        public string Label { get; set; }
        public string MacAddress { get; set; }
        public string MerchantId { get; set; }
        public string RegisterId { get; set; }
        public string DeviceType { get; set; }
        public string Processor { get; set; }
        public string LastSeen { get; set; }
    }
}
