/*
 * Sets fixed values into the inherited tables from the constructor. LinkPointAltGatewayConfig
 * repeats these values with a different a.
 */
namespace nsoftware.core
{
    /// <summary>
    /// LinkPointGatewayConfig is the configuration for LinkPoint.
    /// </summary>
    /// <hidden/>
    internal class LinkPointGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of LinkPointGatewayConfig.
        /// </summary>
        public LinkPointGatewayConfig()
        {
            a = 42;
            b = "secure.linkpt.net:1129";
            c = new string[]{"filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "filler", "NULL", "filler", "filler", "filler", "filler", "filler", "filler"};
            // The same name fills two slots each: r_avs at 3 and 6, and r_error at 1 and 9.
            d = new string[]{"r_approved", "r_error", "r_message", "r_avs", "r_ref", "r_ordernum", "r_avs", "r_score", "NULL", "r_error"};
            e = new string[]{};
            f = 0;
            g = new string[]{"SALE", "PREAUTH", "POSTAUTH", "CREDIT", "VOID", "POSTAUTH", "NULL"};
            h = new string[1];
            i = new string[]{"APPROVED", null, null, null};
            // j and k both begin with an empty string, so index 0 holds an empty value, not null.
            j = new string[]{"", "provided", "illegible", "not_present"};
            k = new string[]{"", "GOOD"};
        }
    }

}
