// Maker and checker: the uploader's Req_maker and Req_checker, and its watches on Rq_Maker_Checker
// (MDIForm.subchecker / submaker, key 54211 "uploader pending" / "uploader authenticated", read by
// MakerChecker.notify and Checker_authenticate.notify). Each request is pushed on to those watching.
using System.Threading;

namespace StandIns
{
    static partial class BackOffice
    {
        /// <summary>The last hash key (51803) given to a routed request.</summary>
        static int Hashes;

        static void AddMakerChecker()
        {
            // 13004 "user,type,count,limit,Authenticate|Cancel" goes to the checkers with a hash key for the answer
            Handlers["om_route_maker_checker_fu"] = rq =>
            {
                Push(new Nm().Add(54211, "uploader pending").Add(13004, rq.Get(13004))
                             .Add(51803, "MC" + Interlocked.Increment(ref Hashes)));
                return new Reply();
            };
            // the checker's Approve/Reject (10303) goes to the makers; each takes its own user's (54294)
            Handlers["om_authenticate_fu"] = rq =>
            {
                Push(new Nm().Add(54211, "uploader authenticated").Add(54294, rq.Get(54294))
                             .Add(10303, rq.Get(10303)).Add(51803, rq.Get(51803)));
                return new Reply();
            };
        }
    }
}
