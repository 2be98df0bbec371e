using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Stream callback of the devices accepted on the admin connector:
/// runs each requested page through the device's page encyclopaedia
/// and sends the reply back on the same device.<br>
/// </summary>
public class standard_admin_callback : OMStdStreamCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public standard_admin_callback()
    {
    }

    /// <summary>
    /// Answers each NM of the message whose field 0 names a page.<br>
    /// </summary>
    public override void OMcall(string sDeviceName, OMMessage oReadMsg,
                               Object oContext)
    {
        OMNM oReadNM = new OMNM(oReadMsg);

        do
        {
            String sPage = oReadNM.OMgetDataString(OMFieldIds.MNM_REQUEST, 0);

            if (sPage != null && sPage.Length != 0)
                OManswer(sDeviceName, sPage, oReadNM);
        } while (oReadNM.OMnext());
    }

    /// <summary>
    /// Runs the page (or its help) in the language of the request,
    /// english if it names none, and sends in one message:<br>
    /// -in english, a text header;<br>
    /// -the page's NMs;<br>
    /// -in english and without error, a text footer;<br>
    /// -an NM whose ok field is empty on success, else holds the
    ///  error code and its description.<br>
    /// Each NM carries the page name as response and the request's
    /// language, pipe, route and user message fields, if any.<br>
    /// </summary>
    public virtual void OManswer(String sDeviceName, String sPage, OMNM oReadNM)
    {
        String sLangIn = oReadNM.OMgetDataString(OMFieldIds.MNM_RESPONSE_LANG, 0);
        String sLang = (sLangIn == null) ? OMConsts.ENGLISH : sLangIn;
        bool bEnglish = sLang.CompareTo(OMConsts.ENGLISH) == 0;
        OMMessage oPageMsg = new OMMessage();
        OMMessage oReply = new OMMessage();
        DateTime oNow = DateTime.Now;
        OMNM oNM;
        int iError = 0;

        try
        {
            PRO_oPageEnc.OMrunPage(sDeviceName, sPage, oReadNM, oPageMsg, sLang);
        }
        catch (OMException oEx)
        {
            iError = oEx.OMgetFirstError();
        }
        catch (Exception)
        {
            iError = OMErrors.RUNTIME_ERROR;
        }

        if (bEnglish)
        {
            oNM = new OMNM();
            oNM.OMaddData(OMFieldIds.MNM_TEXT, PRO_oVerse.OMgetAdminName() + " (" + PRO_oVerse.OMgetUniqueName() + ")  " + OMMisc.OMgetFmtTime(oNow, OMTags.FMT_TIME_HHMMSS_DISPLAY) + " " + OMMisc.OMgetFmtTime(oNow, OMTags.FMT_TIME_CCYYMMDD_DISPLAY) + "  " + sPage + "\n\n");
            addReplyNM(oReply, oNM, sPage, oReadNM);
        }

        if (oPageMsg.OMgetMsgLen() > 0)
        {
            oNM = new OMNM(oPageMsg);
            do
            {
                addReplyNM(oReply, oNM, sPage, oReadNM);
            } while (oNM.OMnext());
        }

        oNM = new OMNM();
        if (bEnglish && iError == 0)
        {
            oNM.OMaddData(OMFieldIds.MNM_TEXT, "\nDone.\n");
            addReplyNM(oReply, oNM, sPage, oReadNM);
            oNM = new OMNM();
        }

        if (iError == 0)
        {
            oNM.OMaddField(OMFieldIds.MNM_RESPONSE_CODE);
        }
        else
        {
            oNM.OMaddData(OMFieldIds.MNM_RESPONSE_CODE, Convert.ToString(iError));
            oNM.OMaddData(OMFieldIds.MNM_RESPONSE_CODE, OMErrors.OMgetErrorDesc(iError));
        }
        addReplyNM(oReply, oNM, sPage, oReadNM);

        PRO_oVerse.OMsendMessage(sDeviceName, oReply);
    }

    /// <summary>
    /// Marks an NM as the response to the page, copies into it the
    /// request's language, pipe and route (OMReqPrc_Fields of the
    /// channel) and user message (32760, by which an OMRequest
    /// matches its reply), and appends it to the reply.<br>
    /// </summary>
    protected internal virtual void addReplyNM(OMMessage oReply, OMNM oNM, String sPage, OMNM oReadNM)
    {
        oNM.OMaddData(OMFieldIds.MNM_RESPONSE, sPage);
        foreach (int iField in new int[] { OMFieldIds.MNM_RESPONSE_LANG, 32748, 32759, OMFieldIds.MNM_USER_MSG })
            oReadNM.OMcopyField(oNM, iField);
        oReply.OMappendMsg(oNM.OMwriteMsg());
    }
}
}
