/*
 * Request bodies carrying provider and location ids, with one variant adding an email and a VIN.
 */
namespace GarvoTo.Requests
{
    public class Request
    {
        public string providerId { get; set; }
        public string locationId { get; set; }
    }

    public class EmailVINRequest : Request
    {
        public string email { get; set; }
        public string vin { get; set; }
    }
}
