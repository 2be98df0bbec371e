// om_get_scrips: the scrips the stand-in holds, as read from the uploader's CRqCbGetBSEdetail
// (10100 scrip code, 63100 trading symbol, 10610 group, 63003 scrip key, 61002 ISIN; one data NM each).
namespace StandIns
{
    static partial class BackOffice
    {
        /// <summary>Segment, scrip code, trading symbol, group, scrip key, ISIN.</summary>
        static readonly string[][] Scrips =
        {
            new[] { "bse_cm", "500325", "RELIANCE", "A", "500325", "INE002A01018" },
            new[] { "bse_cm", "500180", "HDFCBANK", "A", "500180", "INE040A01034" },
            new[] { "bse_cm", "532540", "TCS", "A", "532540", "INE467B01029" },
        };

        static void AddScrips()
        {
            // 63001 segment
            Handlers["om_get_scrips"] = rq =>
            {
                var rp = new Reply();
                foreach (string[] s in Scrips)
                    if (s[0] == rq.Get(63001))
                        rp.Data.Add(new Nm().Add(10100, s[1]).Add(63100, s[2]).Add(10610, s[3]).Add(63003, s[4]).Add(61002, s[5]));
                return rp;
            };
        }
    }
}
