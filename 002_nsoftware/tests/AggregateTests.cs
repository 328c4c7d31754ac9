using NUnit.Framework;
using nsoftware.IBizPay;

namespace nsoftware.Tests {
    [TestFixture]
    public class AggregateTests {
        // The value the program's designer (frmAuthorize.Designer.vb) gives Icharge1.Card.Aggregate.
        private const string DesignerAggregate = "<EPCardType>\n  <CVVIndicator>1</CVVIndicator>\n  <ExpMonth>1</ExpMonth>\n  <ExpYear>0</ExpYear>\n  <CardType>0</CardType>\n</EPCardType>";

        [Test]
        public void CardAggregateReadsBackWhatTheDesignerSets() {
            EPCardType card = new EPCardType();
            card.Aggregate = DesignerAggregate;

            Assert.AreEqual(TCVVIndicators.cvviProvided, card.CVVIndicator);
            Assert.AreEqual(1, card.ExpMonth);
            Assert.AreEqual(0, card.ExpYear);
            Assert.AreEqual(TCardTypes.ctUnknown, card.CardType);
            Assert.AreEqual("", card.Number);
            Assert.AreEqual(DesignerAggregate, card.Aggregate);

            card.CVVIndicator = TCVVIndicators.cvviProvided;
            Assert.AreEqual(DesignerAggregate, card.Aggregate);
        }
    }
}
