using System.ComponentModel;
using NUnit.Framework;
using nsoftware.IBizPay;

namespace nsoftware.Tests {
    [TestFixture]
    public class LicenceTests {
        // Every component method runs the same runtime-licence check before its own work;
        // construction is not checked, the first method call is refused.
        [Test]
        public void ComponentMethodIsRefusedWithoutRuntimeLicence() {
            using (Cardvalidator validator = new Cardvalidator()) {
                Assert.AreEqual("", validator.RuntimeLicense);
                Assert.Throws<LicenseException>(() => validator.ValidateCard());
                Assert.Throws<LicenseException>(() => validator.Reset());
            }
        }
    }
}
