using System;
using GarvoTo;
using GarvoTo.Response;
using GarvoTo.Responses;
using StandIn;
using Xunit;

namespace GarvoTo.Tests
{
    public class SignUpTests : IDisposable
    {
        private const string Url = "http://127.0.0.1:5081";
        /// <summary>
        /// This port must match Url.
        /// </summary>
        private readonly StandInServer server = new StandInServer(5081);

        public SignUpTests()
        {
            server.Start();
        }

        public void Dispose()
        {
            server.Stop();
        }

        private static SignUp Client(string providerId = "P100")
        {
            SignUp signUp = new SignUp();
            signUp.Setup(Url, providerId, "L1");
            return signUp;
        }

        [Fact]
        public void SignupCreatesTheAccountAndVehicleThatStateThenReports()
        {
            SignUp signUp = Client();
            StateResponse before = signUp.GetState("dana@example.com", "1HGCM82633A004352");
            SignupResponse created = signUp.Signup("dana@example.com", "1HGCM82633A004352");
            StateResponse after = signUp.GetState("dana@example.com", "1HGCM82633A004352");
            SignupResponse again = signUp.Signup("dana@example.com", "1HGCM82633A004352");

            Assert.False(before.accountExists || before.vehicleExists);
            Assert.True(created.accountCreated && created.vehicleCreated);
            Assert.True(after.accountExists && after.vehicleExists);
            Assert.True(again.accountExists);
            Assert.Equal(created.accountId, again.accountId);
            Assert.False(again.vehicleCreated);
            Assert.NotNull(again.vehicleError);
        }

        [Fact]
        public void SignupWithNoEmailAddressAnswersAnAccountError()
        {
            SignupResponse response = Client().Signup("", "2HGCM82633A004352");

            Assert.False(response.accountCreated);
            Assert.Equal("Not an email address: ", response.accountError);
            Assert.True(response.vehicleCreated);
        }

        [Fact]
        public void PitchGivesTheProvidersMessage()
        {
            PitchResponse pitch = Client().GetPitch();

            Assert.False(string.IsNullOrEmpty(pitch.message.intro));
            Assert.False(string.IsNullOrEmpty(pitch.message.outro));
            Assert.NotEmpty(pitch.message.bullets);
        }

        [Fact]
        public void TheServicesErrorTextIsThrown()
        {
            Exception error = Assert.Throws<Exception>(() => Client("P999").GetPitch());

            Assert.Equal("Unknown provider: P999", error.Message);
        }

        [Fact]
        public void ACallBeforeSetupThrows()
        {
            // Setup is never called here. The client is expected to throw an error whose message
            // starts with "Missing values".
            Exception error = Assert.Throws<Exception>(() => new SignUp().GetState("dana@example.com", "V1"));

            Assert.StartsWith("Missing values", error.Message);
        }
    }
}
