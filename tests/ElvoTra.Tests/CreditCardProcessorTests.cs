/*
 * Tests the card processor through its public calls. Each transaction uses a newly set up
 * processor, and the tests check the status, operation type, amount and ids in the response. One
 * test reaches PaymentControl by reflection to feed it an answer that is not a response. Another
 * checks that Setup rejects input that has no merchant.
 */
using System;
using ElvoTra.DTO;
using ElvoTra.Messages;
using Xunit;

namespace ElvoTra.Tests
{
    public class CreditCardProcessorTests
    {
        private const string SetupParams = "{\"MerchantId\":\"M1\",\"RegisterId\":\"R1\",\"currency\":1}";

        /// <summary>
        /// Each call builds its own processor and initializes it with what Setup returns for
        /// SetupParams, so the void is linked to the sale only by the id it passes as reference
        /// code.
        /// </summary>
        private static TransactionResponse Run(RunTransaction.OperationType type, uint amountInCents, string referenceCode = "")
        {
            CreditCardProcessor processor = new CreditCardProcessor();
            processor.InitializeSettings(processor.Setup(SetupParams));
            return processor.RunTransaction(new TransactionRequest { TransactionType = type, AmountInCents = amountInCents, referenceCode = referenceCode });
        }

        [Fact]
        public void ASaleAndItsVoidGiveThePagesAnswers()
        {
            TransactionResponse sale = Run(RunTransaction.OperationType.SALE, 1250, "T1");
            // The sale's transactionId becomes the void's reference code, and the test expects the
            // void to answer with that same id.
            TransactionResponse voided = Run(RunTransaction.OperationType.VOID, 1250, sale.transactionId);

            Assert.Equal("APPROVED", sale.status);
            Assert.Equal("SALE", sale.operationType);
            Assert.Equal(1250u, sale.amountInCents);
            Assert.False(string.IsNullOrEmpty(sale.approvalCode));
            Assert.Equal("APPROVED", voided.status);
            Assert.Equal("VOID", voided.operationType);
            Assert.Equal(sale.transactionId, voided.transactionId);
        }

        [Fact]
        public void AnAmountAboveTheLimitIsDeclined()
        {
            // 50001 cents is 500.01. The test expects this refund to be declined while still being
            // reported as a REFUND.
            TransactionResponse refund = Run(RunTransaction.OperationType.REFUND, 50001);

            Assert.Equal("DECLINED", refund.status);
            Assert.Equal("REFUND", refund.operationType);
        }

        [Fact]
        public void AnAnswerThatIsNoResponseStillEndsTheTransaction()
        {
            // The type and its members are looked up by name, so renaming PaymentControl,
            // transactionRequested, webView_Result or ApiTransactionResponse breaks this test only
            // at run time.
            Type type = typeof(CreditCardProcessor).Assembly.GetType("ElvoTra.Messages.PaymentControl");
            object paymentControl = Activator.CreateInstance(type);
            type.GetField("transactionRequested").SetValue(paymentControl, true);

            // The plain text stands for an answer that is not a response. The test expects it to
            // clear the pending flag and leave no response set.
            type.GetMethod("webView_Result").Invoke(paymentControl, new object[] { "Card reader not found" });

            Assert.False((bool)type.GetField("transactionRequested").GetValue(paymentControl));
            Assert.Null(type.GetProperty("ApiTransactionResponse").GetValue(paymentControl));
        }

        [Fact]
        public void SetupWithoutAMerchantGivesEmptyParams()
        {
            // An empty string is expected both when MerchantId is missing and when the input is
            // empty.
            Assert.Equal("", new CreditCardProcessor().Setup("{\"RegisterId\":\"R1\"}"));
            Assert.Equal("", new CreditCardProcessor().Setup(""));
        }
    }
}
