// Stand-in for the back-office server: the answers to the uploader's requests, kept in memory and in
// the users file (users.txt). Written from the uploader's request builders and reply callbacks.
namespace StandIns
{
    static partial class BackOffice
    {
        static BackOffice()
        {
            AddScrips();
            AddUpload();
            AddLogin();
            AddEngine();
            AddHoldings();
            AddMail();
            AddMakerChecker();
            // om_login_uploader: 31003 user, 30004 password; the user type (54036) comes in the final reply
            Handlers["om_login_uploader"] = rq =>
            {
                var rp = new Reply();
                string[] u;
                if (Users.TryGetValue(rq.Get(31003) ?? "", out u) && u[1] == rq.Get(30004))
                    rp.Final.Add(54036, u[2]);
                else
                {
                    rp.Code = "1";
                    rp.Text = "invalid user name or password";
                }
                return rp;
            };
        }
    }
}
