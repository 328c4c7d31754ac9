/*
 * Turns a done count into a percentage of po; for example po 200 and done 50 give 25. When po or
 * done is not positive it returns the last value, which starts at -1.
 */
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41i3 {
    internal int a(long done) {
      if (po > 0 && done > 0) {
        percent = (int) ((100 * done) / po);
      }
      return percent;
    }
    internal long po = 0;
    private int percent = -1;
  }
}
