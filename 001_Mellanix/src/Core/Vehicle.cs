/*
 * Holds a vehicle's year, mileage and VIN, all as unparsed strings.
 */
namespace Mellanix.Core
{
    public class Vehicle
    {
        public string year { get; set; }
        public string mileage { get; set; }
        public string vin { get; set; }
    }
}
