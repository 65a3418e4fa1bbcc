/*
 * A blocking client for a JSON HTTP service that checks state, fetches a pitch and signs up an
 * email and VIN. Setup must run first, storing the base address and the ids that Post stamps into
 * every body. Each public call posts to an endpoint appended to the base address and waits on
 * Result for the reply. Replies other than 200 or 201 become exceptions carrying the service's
 * error text.
 */
using GarvoTo.Responses;
using GarvoTo.Response;
using System;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using GarvoTo.Requests;
using System.Net;

namespace GarvoTo
{
    public class SignUp
    {
        const string PITCH_URL = "pitch";
        const string STATE_URL = "state";
        const string ENROLL_URL = "enroll";
        const string SIGNUP_URL = "signup";

        private string url;
        private string providerId;
        private string locationId;

        public void Setup(string URL, string providerId, string locationId)
        {
            this.url = URL;
            if (!url.Last().Equals('/')) url += "/";
            this.providerId = providerId;
            this.locationId = locationId;
        }

        public StateResponse GetState(string Email, string VIN)
        {
            EmailVINRequest request = new EmailVINRequest();
            request.email = Email;
            request.vin = VIN;

            HttpResponseMessage response = Post(request, STATE_URL);

            StateResponse stateResponse = response.Content.ReadAsAsync<StateResponse>().Result;
            return stateResponse;
        }

        public PitchResponse GetPitch(){
            // Sends an EmailVINRequest with email and vin left null, so only the ids filled in by
            // Post carry data; failed statuses already throw inside Post.
            HttpResponseMessage response = Post<Request>(new EmailVINRequest(), PITCH_URL);

            try
            {
                PitchResponse pitchResponse = response.Content.ReadAsAsync<PitchResponse>().Result;
                return pitchResponse;
            }
            catch (Exception)
            {
                // A body that cannot be parsed as a pitch is surfaced as raw text in the exception
                // message.
                string errorString = response.Content.ReadAsStringAsync().Result;
                throw new ApplicationException(errorString);
            }
        }

        public SignupResponse Signup(string Email, string VIN)
        {
            EmailVINRequest request = new EmailVINRequest();
            request.email = Email;
            request.vin = VIN;

            HttpResponseMessage response = Post(request, SIGNUP_URL);

            SignupResponse signupResponse = response.Content.ReadAsAsync<SignupResponse>().Result;
            return signupResponse;
        }
        
        private HttpResponseMessage Post<T>(T request, string method) where T : Request
        {
            // SecurityProtocol is static, so this resets the allowed TLS versions for the whole
            // process on every send.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            // Guards against use before Setup; an empty provider or location id counts as missing
            // too.
            if (string.IsNullOrEmpty(this.url) || string.IsNullOrEmpty(this.locationId) || string.IsNullOrEmpty(this.providerId))
                throw new Exception("Missing values. Please run setup method.");

            var client = new HttpClient();
            client.DefaultRequestHeaders.Add("Accept", "application/json");

            // Overwrites any ids the caller set, so every body carries the values from Setup.
            request.locationId = locationId;
            request.providerId = providerId;

            HttpResponseMessage response = client.PostAsJsonAsync<T>(url + method, request).Result;
            // The body is already read into memory, so the client can go.
            client.Dispose();
            if (response.StatusCode == HttpStatusCode.OK || response.StatusCode == HttpStatusCode.Created)
            {
                // Return successful response
                return response;
            }
            else
            {
                // Throw exception for failed request
                ErrorResponse errorResponse = response.Content.ReadAsAsync<ErrorResponse>().Result;
                throw new Exception(errorResponse.error);
            }
        }
    }
}
