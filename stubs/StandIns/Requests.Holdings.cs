// The depository map the NSDL-CDSL holdings upload asks for (omGetDPID_ClientID_Mapping,
// CRqCbGetDPID_ClientID in modRequest.RequestCallbacks), from the DP accounts the stand-in holds (om_add_dp_acct_no,
// Requests.Upload.cs). The holdings (om_add_btst_holdings_fu) and positions (om_publish_cf_positions_fu)
// these uploads send are kept by that file's store.
namespace StandIns
{
    static partial class BackOffice
    {
        static void AddHoldings()
        {
            // 64056 broker: one data NM per DP account of the broker that names a client, 64966 DP
            // account, 64860 client
            Handlers["om_get_dp_id_acct_id_fu"] = rq =>
            {
                var rp = new Reply();
                lock (Records)
                    foreach (var kv in Records)
                        if (kv.Key.StartsWith("dp|") && kv.Value.Get(64056) == rq.Get(64056) && kv.Value.Get(64860) != null)
                            rp.Data.Add(new Nm().Add(64966, kv.Value.Get(64966)).Add(64860, kv.Value.Get(64860)));
                return rp;
            };
        }
    }
}
