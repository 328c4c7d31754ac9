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

        // The program sets Icharge1.Card.Number, ExpMonth and ExpYear one by one through the component.
        [Test]
        public void CardSetThroughTheComponentAsTheProgramDoes() {
            using (Icharge icharge = new Icharge()) {
                icharge.Card.Number = "4111 1111-1111 1111";
                icharge.Card.ExpMonth = 12;
                icharge.Card.ExpYear = 2030;

                Assert.AreEqual("4111111111111111", icharge.Card.Number);
                Assert.AreEqual((TCardTypes)1, icharge.Card.CardType);   // Visa, found from the number
                Assert.AreEqual(12, icharge.Card.ExpMonth);
                Assert.AreEqual(30, icharge.Card.ExpYear);               // kept as two digits

                Assert.Throws<IBizPayException>(() => icharge.Card.ExpMonth = 13);
                Assert.Throws<IBizPayException>(() => icharge.Card.Number = "4111x");
                Assert.AreEqual(12, icharge.Card.ExpMonth);
                Assert.AreEqual("4111111111111111", icharge.Card.Number);
            }
        }

        // Each customer field reads back under its own name, and the component works on the record it is given.
        [Test]
        public void CustomerFieldsKeepTheirNames() {
            EPCustomer customer = new EPCustomer();
            customer.Address = "1 Main St"; customer.City = "Springfield"; customer.Country = "US";
            customer.Email = "ann@example.com"; customer.Fax = "555-0101"; customer.FirstName = "Ann";
            customer.FullName = "Ann Lee"; customer.Id = "C42"; customer.LastName = "Lee";
            customer.Phone = "555-0100"; customer.State = "IL"; customer.Zip = "62701";

            using (Icharge icharge = new Icharge()) {
                icharge.Customer = customer;
                EPCustomer held = icharge.Customer;
                CollectionAssert.AreEqual(
                    new[] { "1 Main St", "Springfield", "US", "ann@example.com", "555-0101", "Ann", "Ann Lee", "C42", "Lee", "555-0100", "IL", "62701" },
                    new[] { held.Address, held.City, held.Country, held.Email, held.Fax, held.FirstName,
                            held.FullName, held.Id, held.LastName, held.Phone, held.State, held.Zip });
                icharge.Customer.City = "Chicago";
                Assert.AreEqual("Chicago", customer.City);
            }
            EPCustomer copy = (EPCustomer)customer.Clone();
            copy.City = "Peoria";
            Assert.AreEqual("Chicago", customer.City);
        }

        [Test]
        public void BankAccountOfTheCheck() {
            EPBank bank = new EPBank("011000015", "123456789", AccountTypes.acctChecking, "Main", "Ann Lee");
            using (Echeck echeck = new Echeck()) {
                echeck.Bank = bank;
                EPBank held = echeck.Bank;
                Assert.AreEqual("011000015", held.RoutingNumber);
                Assert.AreEqual("123456789", held.AccountNumber);
                Assert.AreEqual(AccountTypes.acctChecking, held.AccountType);
                Assert.AreEqual("Main", held.Name);
                Assert.AreEqual("Ann Lee", held.AccountHolderName);

                held.AccountType = (AccountTypes)1;                      // savings
                Assert.AreEqual((AccountTypes)1, bank.AccountType);
                Assert.Throws<IBizPayException>(() => held.AccountType = (AccountTypes)2);
                Assert.AreEqual((AccountTypes)1, bank.AccountType);
            }
        }

        // The proxy record keeps the Proxy-Authorization value the transport sends.
        [Test]
        public void ProxyCredentialsGiveBasicAuthorization() {
            Proxy proxy = new Proxy("proxy.example", 3128, "user", "pass");
            Assert.AreEqual("proxy.example", proxy.Server);
            Assert.AreEqual(3128, proxy.Port);
            Assert.AreEqual("Basic dXNlcjpwYXNz", proxy.Unwrap().f());   // base64 of user:pass
            proxy.User = "";
            Assert.AreEqual("", proxy.Unwrap().f());
            Assert.AreEqual("", new Proxy("proxy.example", 3128).Unwrap().f());

            proxy.User = "user";
            proxy.AuthScheme = ProxyAuthSchemes.authBasic;                  // a new scheme drops the credentials
            Assert.AreEqual("", proxy.User);
            Assert.AreEqual("", proxy.Password);

            using (Icharge icharge = new Icharge()) {
                Assert.AreEqual(80, icharge.Proxy.Port);
                icharge.Proxy.Server = "proxy.example";
                icharge.Proxy.Port = 8080;
                Assert.AreEqual("proxy.example", icharge.Proxy.Server);
                Assert.AreEqual(8080, icharge.Proxy.Port);
            }
        }

        // A cloned list finds, indexes and removes its own items.
        [Test]
        public void ClonedListsFindTheirOwnItems() {
            using (Icharge icharge = new Icharge()) {
                icharge.SpecialFields.Add(new EPSpecialField("x_po_num", "1042"));
                EPSpecialFieldList fields = (EPSpecialFieldList)icharge.SpecialFields.Clone();
                Assert.AreEqual(0, fields.IndexOf(fields[0]));
                Assert.IsTrue(fields.Remove(fields[0]));
                Assert.AreEqual(0, fields.Count);
            }
            CardRangeList ranges = new CardRangeList(new System.Collections.ArrayList(), false);
            ranges.Add(new CardRange());
            CardRangeList clone = (CardRangeList)ranges.Clone();
            Assert.IsTrue(clone.Contains(clone[0]));
        }
    }
}
