using ElvoTra.DTO;
using ElvoTra.Messages;
using Xunit;

namespace ElvoTra.Tests
{
    public class CreditCardProcessorTests
    {
        private const string SetupParams = "{\"MerchantId\":\"M1\",\"RegisterId\":\"R1\",\"currency\":1}";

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
            TransactionResponse refund = Run(RunTransaction.OperationType.REFUND, 50001);

            Assert.Equal("DECLINED", refund.status);
            Assert.Equal("REFUND", refund.operationType);
        }

        [Fact]
        public void SetupWithoutAMerchantGivesEmptyParams()
        {
            Assert.Equal("", new CreditCardProcessor().Setup("{\"RegisterId\":\"R1\"}"));
            Assert.Equal("", new CreditCardProcessor().Setup(""));
        }
    }
}
