/*
 * Result shapes deserialized from the service's JSON replies: existence flags for an email and VIN
 * pair, a pitch message, signup outcome flags with per-part error text and an account id, and the
 * error text read when a request fails.
 */
using GarvoTo.Response;

namespace GarvoTo.Responses
{
    public class StateResponse{
        public bool accountExists;
        public bool vehicleExists;
    }
}

namespace GarvoTo.Response
{
    public class ErrorResponse{
        public string error;
    }

    public class PitchResponse
    {
        public Message message { get; set; }

        /// <summary>
        /// Pitch text split into an intro, bullet lines and an outro.
        /// </summary>
        public class Message {
            public string intro;
            public string outro;
            public string[] bullets;
        }
    }

    public class SignupResponse
    {
        public bool accountCreated { get; set; }
        public bool accountExists { get; set; }
        public bool vehicleCreated { get; set; }
        public string vehicleError { get; set; }
        public string accountError { get; set; }
        public string accountId { get; set; }
    }
}
