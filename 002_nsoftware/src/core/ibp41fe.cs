/*
 * Builds an empty GatewayConfig: the constructor sets a to -1, b to an empty string, and every
 * other slot to a "(null)" marker or to null.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core {
  internal class ibp41fe : ibp41bb {
    public ibp41fe() 
        : base() {
      this.a = -1;
      this.b = "";
      // The thirty c slots and ten d slots match the lengths used by the populated configs, so
      // slot positions stay consistent.
      this.c = new string[30] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)"};
      this.d = new string[10] {"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)"};
      this.e = new string[0] {};
      this.f = 0;
      this.g = new string[1];
      this.h = new string[1];
      this.i = new string[4];
      this.j = null;
    }
  }
}
