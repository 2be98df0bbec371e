// The login's follow-up requests and the upload option settings, answered from the users store
// (users.txt), as read from the uploader's CRqCbGetUser, CRqCbGetUserPeerdata, CRqCbGetCategoryName,
// CRqCbGetAllUsers, CRqCbGetAllUsersReport and ReqDealerUploaderRoles / ReqUploadCountSetting.
using System;

namespace StandIns
{
    static partial class BackOffice
    {
        /// <summary>The user named by 31003, or null with the error set on rp.</summary>
        static string[] User(Nm rq, Reply rp)
        {
            string[] u;
            if (Users.TryGetValue(rq.Get(31003) ?? "", out u)) return u;
            rp.Code = "1410";
            rp.Text = "User Does Not Exist";
            return null;
        }

        static void AddLogin()
        {
            // one data NM: 64056 broker id, 64057 broker code, 63265 roles, 63279 row limits, 64030 each product
            Handlers["om_get_user_info_fu"] = rq =>
            {
                var rp = new Reply();
                string[] u = User(rq, rp);
                if (u == null) return rp;
                var n = new Nm().Add(64056, u[3]).Add(64057, u[4]).Add(63265, u[5]).Add(63279, u[6]);
                foreach (string s in u[7].Split(',')) n.Add(64030, s);
                rp.Data.Add(n);
                return rp;
            };
            Handlers["om_get_user_peer_data"] = rq =>
            {
                var rp = new Reply();
                string[] u = User(rq, rp);
                if (u != null) rp.Data.Add(new Nm().Add(28561, u[9]));
                return rp;
            };
            // one data NM, 13034 each category
            Handlers["om_get_category"] = rq =>
            {
                var rp = new Reply();
                string[] u = User(rq, rp);
                if (u == null) return rp;
                var n = new Nm();
                foreach (string s in u[8].Split(',')) n.Add(13034, s);
                rp.Data.Add(n);
                return rp;
            };
            // one data NM: 31003 each user, 63265 its roles at the same index; a source user (54247)
            // the store does not hold gets the error and no data NM
            Handlers["om_get_all_fu_userids_fu"] = rq =>
            {
                var rp = new Reply();
                if (User(new Nm().Add(31003, rq.Get(54247)), rp) == null) return rp;
                var n = new Nm();
                foreach (string[] u in Users.Values) n.Add(31003, u[0]).Add(63265, u[5]);
                rp.Data.Add(n);
                return rp;
            };
            // 63265 roles and 63279 row limits are kept in the users store; the rest as the upload
            // requests' handler (AddUpload, added before this) does
            Func<Nm, Reply> f;
            Handlers.TryGetValue("om_modify_user_fu", out f);
            Handlers["om_modify_user_fu"] = rq =>
            {
                string[] u;
                if (Users.TryGetValue(rq.Get(31003) ?? "", out u))
                {
                    u[5] = rq.Get(63265) ?? u[5];
                    u[6] = rq.Get(63279) ?? u[6];
                }
                return (f ?? Default)(rq);
            };
        }
    }
}
