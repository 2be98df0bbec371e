// Stand-in for the back office's answers to the File Upload requests: one store of records by entity
// and key, shared by the add, modify, delete, set, clear and get requests, and the file names
// om_validate_filename_fu has seen. Written from the uploader's request builders (modRequest.*) and
// the reply callbacks (modCallBack, modRequest.RequestCallbacks), which show the codes and the identity fields.
using System;
using System.Collections.Generic;
using System.Linq;

namespace StandIns
{
    static partial class BackOffice
    {
        /// <summary>Records by "entity|key values": the request that last wrote each.</summary>
        static readonly Dictionary<string, Nm> Records = new Dictionary<string, Nm>();

        /// <summary>File names om_validate_filename_fu has seen.</summary>
        static readonly HashSet<string> FileNames = new HashSet<string>();

        /// <summary>
        /// Request, action, entity, then the fields that identify the record. add refuses a key it holds;
        /// modify and delete refuse one it lacks (a key also covers the records it prefixes, as a scrip
        /// group covers its scrips); set adds or replaces; clear drops the entity; get answers the key.
        /// </summary>
        static readonly string[] Keyed =
        {
            "om_add_account_fu add account 54001", "om_add_account_all_user_fu add account 54001",
            "om_modify_account_fu modify account 54001", "om_change_account_group_id_fu modify account 54001",
            "om_enable_disable_acct_exch_fu modify account 54001", "om_delete_account delete account 54001",
            "om_get_acct_info get account 54001",
            "om_add_user_fu add user 31003", "om_modify_user_fu modify user 31003", "om_modify_user modify user 31003",
            "om_change_user_details_fu modify user 31003", "om_change_user_branch_fu modify user 31003",
            "om_change_user_branch_broker_fu modify user 31003", "om_map_dealer_firmid_fu modify user 31003",
            "om_delete_user delete user 31003",
            "om_add_investor_client_fu add investor 31003", "om_modify_investor_client_fu modify investor 31003",
            "om_delete_investor_client_fu delete investor 31003",
            "om_add_dp_acct_no add dp 64966", "om_modify_dp_acct_no modify dp 64966",
            "om_add_category add category 10025", "om_modify_category modify category 10025",
            "om_add_branch add branch 64053",
            "add_company add company 64926", "edit_company modify company 64926",
            "om_add_scrip_groups add scripgroup 64283 63001 63100 3 10610 10106",
            "om_delete_scrip_group delete scripgroup 64283",
            "om_add_block_fu add block 64056 64053 31003 64052 54056 54001 13034 12003 64030 64253 63001 63100 3 10610 10100",
            "om_delete_block_fu delete block 64056 64053 31003 64052 54056 54001 13034 12003 64030 64253 63001 63100 3 10610 10100",
            "om_srms_add_scrip_group_fu add srmsgroup 64283 63001 63100 3 10610 10106",
            "om_srms_add_allowed_group_fu add allowedgroup 13034 12003 63001 63100 3 10610 10106",
            "om_srms_delete_allowed_group_fu delete allowedgroup 13034 12003 63001 63100 3 10610 10106",
            "om_add_scrip_basket_fu add basket 64028 64403 63001 10100",
            "om_add_rest_scrip_basket add restbasket 64029 64416 63001 10100",
            "om_add_rest_scrip_basket_fu add restbasket 64029 64416 63001 10100",
            "om_add_holdings_fu add holdings 54001 63001 10100 64030", "om_modify_holdings_fu modify holdings 54001 63001 10100 64030",
            "om_clear_holdings_fu clear holdings", "om_add_btst_holdings_fu add t1holdings 54001 63001 10100 64030",
            "om_clear_btst_holdings_fu clear t1holdings", "om_add_holdings_mf_fu add mfholdings 54001 63001 10100 64030",
            "om_clear_holdings_mf clear mfholdings",
            "om_rms_limits_fu set limits 54001 31003 64052 64053 64056 10101 63002 64030 10100",
            "om_publish_cf_positions_fu set positions 54001 31003 64052 63001 10100 64030 54211",
            "om_set_scrip_margin_fu set margin 63001 10100",
        };

        /// <summary>Requests whose callback (CRq_Cb_ofs) reads success from 49166 of the first reply NM.</summary>
        static readonly string[] Ofs = { "add_company", "edit_company", "add_company_ofs_issues", "edit_company_ofs_issues",
                                         "set_broker_appno_range", "set_broker_chqno_range" };

        static void AddUpload()
        {
            foreach (string s in Keyed)
            {
                string[] a = s.Split(' ');
                Handlers[a[0]] = rq => Keep(rq, a[1], a[2], a.Skip(3).Select(int.Parse).ToArray());
            }
            foreach (string s in Ofs)
            {
                Func<Nm, Reply> h;
                Func<Nm, Reply> f = Handlers.TryGetValue(s, out h) ? h : Default;
                Handlers[s] = rq =>
                {
                    Reply rp = f(rq);
                    if (rp.Code == null) rp.Data.Add(new Nm().Add(49166, "SUCCESS"));
                    return rp;
                };
            }
            // 30000 file name: 1831 for a name seen before (CRqCbUniqueFileUpload, btnUpload)
            Handlers["om_validate_filename_fu"] = rq =>
            {
                var rp = new Reply();
                lock (FileNames)
                    if (!FileNames.Add(rq.Get(30000) ?? ""))
                    {
                        rp.Code = "1831";
                        rp.Text = "file already exists";
                    }
                return rp;
            };
        }

        static Reply Keep(Nm rq, string sAction, string sEntity, int[] aiKey)
        {
            var rp = new Reply();
            string sKey = sEntity + string.Concat(aiKey.Select(i => "|" + rq.Get(i)));
            lock (Records)
            {
                List<string> l = Records.Keys.Where(k => k == sKey || k.StartsWith(sKey + "|")).ToList();
                // the users of users.txt are users of the back office too
                bool bHeld = l.Count > 0 || sEntity == "user" && Users.ContainsKey(rq.Get(31003) ?? "");
                if (sAction == "add" && bHeld)
                {
                    int iFirst = aiKey[0];
                    rp.Code = iFirst == 64966 ? "1648" : "8";
                    rp.Text = iFirst == 64966 ? "dp account number already exist" : "already exists";
                }
                else if ((sAction == "modify" || sAction == "delete") && !bHeld)
                {
                    int iFirst = aiKey[0];
                    rp.Code = iFirst == 54001 ? "1617" : iFirst == 31003 ? "1410" : iFirst == 64966 ? "1647" : "9";
                    rp.Text = iFirst == 54001 ? "Account Id Does Not Exist" : iFirst == 31003 ? "User Does Not Exist"
                            : iFirst == 64966 ? "dp account number does not exist" : "does not exist";
                }
                else if (sAction == "delete" || sAction == "clear")
                    l.ForEach(k => Records.Remove(k));
                else if (sAction == "get")
                {
                    if (bHeld) rp.Data.Add(Key(rq, aiKey));
                }
                else
                    Records[sKey] = rq;
            }
            // the callbacks name the record from its identity fields in the reply, on success as on error
            rp.Final = Key(rq, aiKey);
            return rp;
        }

        /// <summary>The identity fields the request carries.</summary>
        static Nm Key(Nm rq, int[] aiKey)
        {
            var n = new Nm();
            foreach (int i in aiKey)
                if (rq.Get(i) != null) n.Add(i, rq.Get(i));
            return n;
        }
    }
}
