/*
 * Splits a character array into tokens separated by a configurable set of whitespace characters,
 * with a marker character that opens and closes quoted runs. getNextToken runs a state machine
 * over the shared stream, pointer and state fields, and stops after each token it finds.
 * OMhasMoreTokens drives that scan and buffers the result in PRO_sNextToken with PRO_bCurToken
 * set, so OMpeekNextToken can return it without consuming it and OMgetNextToken consumes and
 * counts it. A stream must be set, by constructor or OMsetStream, before tokens are requested;
 * setting one restarts scanning from its first character.
 */
namespace com.prideren.omne.om
{
    public class OMTokenizer : OMPrimal
    {
        public OMTokenizer()
        {
            this.initOMTokenizer();
        }

        public OMTokenizer(char[] acStream)
        {
            // initOMTokenizer must run before the stream is set, because it nulls PRO_acStream and
            // would otherwise discard the stream.
            this.initOMTokenizer();
            this.OMsetStream(acStream);
        }

        public OMTokenizer(string sStream)
        {
            this.initOMTokenizer();
            this.OMsetStream(sStream);
        }

        /// <summary>
        /// The caller's array reference is kept, not copied. State 0 makes the next scan reset the
        /// pointer and token bounds, and the token count restarts at zero.
        /// </summary>
        public virtual void OMsetStream(char[] acStream)
        {
            if (acStream == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsetStream");
            }
            this.PRO_acStream = acStream;
            this.PRO_iState = 0;
            this.PRO_iCurPtr = 0;
            this.PRO_lNumTokens = 0L;
        }

        public virtual void OMsetStream(string sStream)
        {
            if (sStream == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsetStream");
            }
            // The string is converted to a new array, so later changes to the string cannot affect
            // the scan.
            this.PRO_acStream = sStream.ToCharArray();
            this.PRO_iState = 0;
            this.PRO_iCurPtr = 0;
            this.PRO_lNumTokens = 0L;
        }

        /// <summary>
        /// Replaces the whole whitespace set rather than adding to it; an empty string means no
        /// character counts as whitespace.
        /// </summary>
        public virtual void OMsetWhiteSpace(string sWhiteSpace)
        {
            if (sWhiteSpace == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsetWhiteSpace");
            }
            this.PRO_acWhiteSpace = sWhiteSpace.ToCharArray();
        }

        /// <summary>
        /// The marker is tested only after the whitespace check, so a character in both sets acts
        /// as whitespace.
        /// </summary>
        public virtual void OMsetQuote(char cQuote)
        {
            this.PRO_cTknMarker = cQuote;
        }

        /// <summary>
        /// Only tokens consumed through OMgetNextToken are counted; peeks are not.
        /// </summary>
        public virtual long OMgetTokenCount()
        {
            return this.PRO_lNumTokens;
        }

        /// <summary>
        /// A buffered token answers without scanning. Otherwise one scan runs, which can still find
        /// nothing: for "ab  " after "ab", the pointer is at 3 of 4 and only whitespace remains, so
        /// this returns false.
        /// </summary>
        public virtual bool OMhasMoreTokens()
        {
            if (this.PRO_bCurToken)
            {
                return true;
            }
            if (this.moreToParse())
            {
                this.getNextToken();
                if (this.PRO_bGotToken)
                {
                    this.PRO_bCurToken = true;
                    return true;
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// Consumes either the buffered token or a freshly scanned one; with none left it throws
        /// NO_DATA_ERROR.
        /// </summary>
        public virtual string OMgetNextToken()
        {
            if (this.PRO_bCurToken)
            {
                this.PRO_bCurToken = false;
            }
            else if (this.OMhasMoreTokens())
            {
                this.PRO_bCurToken = false;
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMgetNextToken");
            }
            this.PRO_lNumTokens += 1L;
            return this.PRO_sNextToken;
        }

        /// <summary>
        /// The buffer flag is left set, so repeated peeks return the same token and the next
        /// OMgetNextToken returns it too.
        /// </summary>
        public virtual string OMpeekNextToken()
        {
            if (this.PRO_bCurToken)
            {
                return this.PRO_sNextToken;
            }
            if (this.OMhasMoreTokens())
            {
                return this.PRO_sNextToken;
            }
            throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMgetNextToken");
        }

        /// <summary>
        /// Each call resumes from the pointer and state left by the previous call. Clearing the
        /// result first means a call that finds nothing leaves PRO_bGotToken false for
        /// OMhasMoreTokens.
        /// </summary>
        protected internal virtual void getNextToken()
        {
            this.PRO_sNextToken = null;
            this.PRO_bGotToken = false;
            if (this.PRO_acStream == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMgetNextToken");
            }
            // State 0 appears only after a new stream is set or the object is initialized.
            if (this.PRO_iState == 0)
            {
                this.PRO_iCurPtr = 0;
                this.PRO_iTokenStart = 0;
                this.PRO_iTokenEnd = 0;
                this.PRO_iState = 1;
            }
            // Example for "ab cd": 'a' at 0 starts a token (state 3), the space at 2 ends it at
            // index 1 giving "ab", and the scan stops with the pointer at 3; the next call starts
            // "cd" at 3 and reaches the end of input.
            while (this.PRO_iCurPtr < this.PRO_acStream.Length)
            {
                // Whitespace is tested before the marker, which decides which branch handles a
                // character that belongs to both sets.
                if (this.isWhiteSpace(this.PRO_acStream[this.PRO_iCurPtr]))
                {
                    switch (this.PRO_iState)
                    {
                        case 1:
                            this.PRO_iState = 2;
                            break;

                        // A plain token ends at the character just before this whitespace.
                        case 3:
                        {
                            this.PRO_iTokenEnd = this.PRO_iCurPtr - 1;
                            this.PRO_bGotToken = true;
                            this.PRO_iState = 2;
                            this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                            break;
                        }
                        // Whitespace directly after an opening marker becomes the first character
                        // of the quoted run.
                        case 4:
                        {
                            this.PRO_iTokenStart = this.PRO_iCurPtr;
                            this.PRO_iState = 5;
                            break;
                        }
                        case 6:
                        {
                            this.PRO_iTokenEnd = this.PRO_iCurPtr - 2;
                            this.PRO_bGotToken = true;
                            this.PRO_iState = 2;
                            this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                            break;
                        }
                    }
                    if (this.PRO_bGotToken)
                    {
                        break;
                    }
                }
                else if (this.PRO_acStream[this.PRO_iCurPtr] == this.PRO_cTknMarker)
                {
                    // From the start or from whitespace, a marker opens a quoted run; directly
                    // after a plain token it ends that token and opens a run.
                    switch (this.PRO_iState)
                    {
                        case 1:
                        case 2:
                            this.PRO_iState = 4;
                            break;

                        case 3:
                        {
                            this.PRO_iTokenEnd = this.PRO_iCurPtr - 1;
                            this.PRO_bGotToken = true;
                            this.PRO_iState = 4;
                            this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                            break;
                        }
                        case 4:
                        {
                            this.PRO_iTokenStart = this.PRO_iCurPtr;
                            this.PRO_bGotToken = true;
                            this.PRO_iState = 6;
                            break;
                        }
                        // Closes the quoted run, taking its end as two positions before the
                        // pointer.
                        case 5:
                        {
                            this.PRO_iTokenEnd = this.PRO_iCurPtr - 2;
                            this.PRO_bGotToken = true;
                            this.PRO_iState = 6;
                            this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                            break;
                        }
                        case 6:
                        {
                            this.PRO_iState = 4;
                            break;
                        }
                    }
                }
                else
                {
                    // Other characters start a plain token from the start or whitespace states, or
                    // begin the quoted content right after a marker; in states 3 and 5 they simply
                    // extend the current run.
                    switch (this.PRO_iState)
                    {
                        case 1:
                        case 2:
                        {
                            this.PRO_iTokenStart = this.PRO_iCurPtr;
                            this.PRO_iState = 3;
                            break;
                        }
                        case 4:
                        {
                            this.PRO_iTokenStart = this.PRO_iCurPtr;
                            this.PRO_iState = 5;
                            break;
                        }
                        case 6:
                        {
                            this.PRO_iTokenEnd = this.PRO_iCurPtr - 2;
                            this.PRO_bGotToken = true;
                            this.PRO_iTokenStart = this.PRO_iCurPtr;
                            this.PRO_iState = 3;
                            this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                            break;
                        }
                    }
                }
                // The pointer advances before the break, so the next call resumes after the
                // character that ended the token.
                this.PRO_iCurPtr++;
                if (this.PRO_bGotToken)
                {
                    break;
                }
            }
            // Runs both when the input is exhausted and when a token has just been found,
            // finishing whatever the current state still holds.
            switch (this.PRO_iState)
            {
                // A plain token still open runs up to the last character scanned; in "ab cd" the
                // pointer is 5, so "cd" ends at index 4.
                case 3:
                    this.PRO_iTokenEnd = this.PRO_iCurPtr - 1;
                    this.PRO_bGotToken = true;
                    this.PRO_iState = 1;
                    this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                    break;

                // Input ended while a quoted run was still open, with no closing marker.
                case 5:
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetNextToken");

                case 6:
                    this.PRO_iTokenEnd = this.PRO_iCurPtr - 2;
                    this.PRO_iState = 1;
                    this.PRO_sNextToken = new string(this.PRO_acStream, this.PRO_iTokenStart, (this.PRO_iTokenEnd - this.PRO_iTokenStart) + 1);
                    break;
            }
            // State 7 marks the stream as exhausted; moreToParse separately stops OMhasMoreTokens
            // from scanning again.
            if (this.PRO_iCurPtr >= this.PRO_acStream.Length)
            {
                this.PRO_iState = 7;
            }
        }

        /// <summary>
        /// Only the pointer and the length are compared; the state value is not consulted.
        /// </summary>
        protected internal virtual bool moreToParse()
        {
            if (this.PRO_iCurPtr < this.PRO_acStream.Length)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Restores every field to its default. The static DEF_TOKEN_MARKER is read here, so a
        /// later change to it does not affect this instance.
        /// </summary>
        protected internal virtual void initOMTokenizer()
        {
            this.PRO_acStream = null;
            this.PRO_iCurPtr = 0;
            this.PRO_iTokenStart = 0;
            this.PRO_iTokenEnd = 0;
            this.PRO_iState = 0;
            this.PRO_lNumTokens = 0L;
            this.PRO_cTknMarker = DEF_TOKEN_MARKER;
            this.PRO_acWhiteSpace = " \t\n\r".ToCharArray();
            this.PRO_sNextToken = null;
            this.PRO_bGotToken = false;
            this.PRO_bCurToken = false;
        }

        /// <summary>
        /// Linear search through the current whitespace set.
        /// </summary>
        protected internal virtual bool isWhiteSpace(char cChar)
        {
            int num = 0;
            bool flag = false;
            num = 0;
            while (num < this.PRO_acWhiteSpace.Length)
            {
                if (cChar == this.PRO_acWhiteSpace[num])
                {
                    flag = true;
                    break;
                }
                num++;
            }
            return flag;
        }

        public const string DEF_WHITE_SPACE = " \t\n\r";
        /// <summary>
        /// Static and writable, unlike the constants, so changing it affects only tokenizers
        /// initialized afterwards.
        /// </summary>
        public static char DEF_TOKEN_MARKER = '\'';
        /// <summary>
        /// Values taken by PRO_iState during a scan.
        /// </summary>
        protected internal const int STATE_NONE = 0;
        protected internal const int STATE_START = 1;
        protected internal const int STATE_IN_WHITE_SPACE = 2;
        protected internal const int STATE_IN_TOKEN = 3;
        protected internal const int STATE_START_QUOTED_TOKEN = 4;
        protected internal const int STATE_IN_QUOTED_TOKEN = 5;
        protected internal const int STATE_END_QUOTED_TOKEN = 6;
        protected internal const int STATE_END = 7;
        protected internal char[] PRO_acStream;
        protected internal char[] PRO_acWhiteSpace;
        protected internal int PRO_iCurPtr;
        protected internal int PRO_iTokenStart;
        protected internal int PRO_iTokenEnd;
        protected internal int PRO_iState;
        protected internal long PRO_lNumTokens;
        protected internal char PRO_cTknMarker;
        /// <summary>
        /// Last token found; while PRO_bCurToken is true it is buffered and not yet consumed.
        /// </summary>
        protected internal string PRO_sNextToken;
        /// <summary>
        /// Set by getNextToken to report whether its latest scan found a token.
        /// </summary>
        protected internal bool PRO_bGotToken;
        protected internal bool PRO_bCurToken;
    }
}
