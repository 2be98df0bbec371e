// The mail the uploader's Mail Log asks the back office to send (nmc_mail, doMail in modGeneral.FileSqlMailHelpers):
// the stand-in sends no mail; it writes each one it gets to mail.log in its output folder.
namespace StandIns
{
    static partial class BackOffice
    {
        static void AddMail()
        {
            // 50001 from, 50002 to, 50006 subject, 50000 body, 50027 attached file's name, 48201 its content
            Handlers["nmc_mail"] = rq =>
            {
                Program.Log("mail.log", "From: " + rq.Get(50001) + "\nTo: " + rq.Get(50002) + "\nSubject: " + rq.Get(50006)
                    + "\n\n" + rq.Get(50000) + "\n\nAttached: " + rq.Get(50027) + "\n" + rq.Get(48201));
                return new Reply();
            };
        }
    }
}
