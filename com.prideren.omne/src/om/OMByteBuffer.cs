using System;

namespace com.prideren.omne.om
{
    /// <summary>
    /// A growable byte buffer: a backing array (physical length) of which the
    /// first OMgetCurLen() bytes hold data (current length). Callers may write
    /// into OMgetData() directly and then set the current length.
    /// </summary>
    public class OMByteBuffer
    {
        protected internal const int DEF_SIZE = 64;

        protected internal byte[] PRO_ayData;
        protected internal int PRO_iCurLen = 0;

        public OMByteBuffer() : this(DEF_SIZE)
        {
        }

        /// <summary>An empty buffer of the given physical length.</summary>
        public OMByteBuffer(int iSize)
        {
            PRO_ayData = new byte[iSize];
        }

        /// <summary>A buffer holding the given array (not copied).</summary>
        public OMByteBuffer(byte[] ayData)
        {
            PRO_ayData = ayData;
            PRO_iCurLen = ayData.Length;
        }

        /// <summary>A buffer holding a copy of iLen bytes of ayData from iOffSet.</summary>
        public OMByteBuffer(byte[] ayData, int iOffSet, int iLen)
        {
            PRO_ayData = new byte[iLen];
            Array.Copy(ayData, iOffSet, PRO_ayData, 0, iLen);
            PRO_iCurLen = iLen;
        }

        /// <summary>A copy of the data of oBuf.</summary>
        public OMByteBuffer(OMByteBuffer oBuf) : this(oBuf.PRO_ayData, 0, oBuf.PRO_iCurLen)
        {
        }

        public virtual void OMappend(byte[] ayData)
        {
            OMappend(ayData, ayData.Length, 0);
        }

        /// <summary>Appends the first iLen bytes of ayData.</summary>
        public virtual void OMappend(byte[] ayData, int iLen)
        {
            OMappend(ayData, iLen, 0);
        }

        /// <summary>Appends iLen bytes of ayData starting at iOffSet, growing if needed.</summary>
        public virtual void OMappend(byte[] ayData, int iLen, int iOffSet)
        {
            if (iLen > OMgetAvailable())
            {
                OMgrow(Math.Max(iLen - OMgetAvailable(), PRO_ayData.Length));
            }
            Array.Copy(ayData, iOffSet, PRO_ayData, PRO_iCurLen, iLen);
            PRO_iCurLen += iLen;
        }

        public virtual void OMappend(OMByteBuffer oBuf)
        {
            OMappend(oBuf.PRO_ayData, oBuf.PRO_iCurLen, 0);
        }

        /// <summary>Appends the string, one byte per char.</summary>
        public virtual void OMappend(string sData)
        {
            OMappend(OMMisc.OMtoBytes(sData));
        }

        /// <summary>The backing array (valid data up to OMgetCurLen()).</summary>
        public virtual byte[] OMgetData()
        {
            return PRO_ayData;
        }

        public virtual string OMgetDataString()
        {
            return OMMisc.OMtoString(PRO_ayData, 0, PRO_iCurLen);
        }

        public virtual int OMgetCurLen()
        {
            return PRO_iCurLen;
        }

        public virtual void OMsetCurLen(int iLen)
        {
            PRO_iCurLen = iLen;
        }

        public virtual int OMgetPhysLen()
        {
            return PRO_ayData.Length;
        }

        /// <summary>Room left: physical length minus current length.</summary>
        public virtual int OMgetAvailable()
        {
            return PRO_ayData.Length - PRO_iCurLen;
        }

        /// <summary>Grows the physical length by iSize bytes, keeping the data.</summary>
        public virtual void OMgrow(int iSize)
        {
            byte[] ayNew = new byte[PRO_ayData.Length + iSize];
            Array.Copy(PRO_ayData, ayNew, PRO_ayData.Length);
            PRO_ayData = ayNew;
        }

        /// <summary>Empties the buffer (current length 0), keeping its physical length.</summary>
        public virtual void OMreset()
        {
            PRO_iCurLen = 0;
        }
    }
}
