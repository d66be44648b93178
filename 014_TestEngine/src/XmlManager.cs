/*
 * Walks a step script loaded as XML from a localized resource. In the script, the root names a
 * start sequence, start elements group named sequence nodes, and each sequence node holds ordered
 * entries that either call a function or perform an action. The constructor selects the matching
 * start group and its first sequence node. GetNextFunctionName resolves the sequence named by the
 * current function name and returns the callFunc of the entry at the current index, replacing that
 * name. ProcessCase inspects a 1-based entry of that sequence: it raises CommandCalled for file
 * actions, or it records the chosen index and may switch start group through
 * ReinitializeTestSequence. All progress lives in shared fields, so each result depends on the
 * order of these calls.
 */
using System;
using System.Xml;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;


namespace TestEngine {

    //Passes the command issued in the event handler
    public class CommandEventArgs : EventArgs
    {
        #region Variables

        string mCommand;
        public string Command
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mCommand; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { mCommand = value; }
        }
        #endregion
        #region "Contructors"
        [MethodImpl(MethodImplOptions.NoInlining)]
        public CommandEventArgs(string command)
        {
            // Assigns through the property setter.
            Command = command;
        }
        #endregion

    }


    public partial class XmlManager
    {
        #region Variables

        /// <summary>
        /// Raised synchronously from ProcessCase with "File pass", "File abort" or "File fail";
        /// other do actions raise nothing.
        /// </summary>
        public event EventHandler<CommandEventArgs> CommandCalled;

        private string mCurrentTestName;
        private string mCurrentTestSequence;
        /// <summary>
        /// Number of entries in the current sequence node; it is set only by GetNextFunctionName,
        /// so CurrentCaseCount reads "0" before the first call.
        /// </summary>
        private int mTestCaseCount;
        /// <summary>
        /// Holds the sequenceName to look up next. GetNextFunctionName replaces it with the
        /// callFunc it returns, so a callFunc value names the sibling sequence node searched on the
        /// following call.
        /// </summary>
        private string mNextFunctionName;
        /// <summary>
        /// Zero-based entry index used by GetNextFunctionName; ProcessCase sets it from its 1-based
        /// argument and ReinitializeTestSequence resets it to 0.
        /// </summary>
        private int mCurrentFunctionIndex;

        private XmlNode mXTestSequencesRoot;
        private XmlNode mXTestSequenceNode;
        private XmlDocument mXDoc;

        /// <summary>
        /// Every start group in the script, kept so ReinitializeTestSequence can switch groups
        /// without querying the document again.
        /// </summary>
        private XmlNodeList mStartXTestCasesNodeList;
        /// <summary>
        /// Children of the selected start group; both lookups search this list by sequenceName.
        /// </summary>
        private XmlNodeList mXTestSequenceNodeList;
        private XmlNodeList mXTestCaseNodeList;

        #endregion //Variables

        //What ProcessCase made of a step's result: nothing found, a command raised, or the next function chosen
        internal enum CaseOutcome
        {
            /// <summary>
            /// Also the result when an entry's second attribute is neither do nor callFunc.
            /// </summary>
            InitFailed,
            DoFcn,
            FunctionSuccess
        }

        public string CurrentTestName
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mCurrentTestName; }
        }

        public string CurrentTestSequence
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mCurrentTestSequence; }
        }
        public string CurrentCaseCount
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return Conversions.ToString(mTestCaseCount); }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public XmlManager()
        {
            string tStartSequence;


            try
            {
                mXDoc = new XmlDocument();
                // The whole script arrives as one string; malformed XML lands in the catch below.
                mXDoc.LoadXml(global::Properties.LocalizedResources.GetStepScript());

                mXTestSequencesRoot = mXDoc.DocumentElement;
                // A missing StartSequence attribute throws here and becomes the fatal exception
                // below.
                mCurrentTestSequence = mXTestSequencesRoot.Attributes["StartSequence"].Value;


                // The path selects start children of descendants that share the root's element
                // name, so the script must repeat the root name in its nesting.
                mStartXTestCasesNodeList = mXTestSequencesRoot.SelectNodes("" + "descendant::" + mXTestSequencesRoot.Name + "/start");
                foreach (XmlNode tStartXTestCasesNode in mStartXTestCasesNodeList)
                {
                    tStartSequence = tStartXTestCasesNode.Attributes["startSequence"].Value;
                    // Ordinal, case-sensitive match; if no start group matches, the sequence
                    // fields stay null.
                    if ((string.CompareOrdinal(tStartSequence, mCurrentTestSequence) == 0))
                    {
                        mXTestSequenceNodeList = tStartXTestCasesNode.ChildNodes;
                        // The first child is the initial sequence, and its name doubles as the
                        // first function name to resolve.
                        mXTestSequenceNode = mXTestSequenceNodeList[0];
                        mCurrentTestName = mXTestSequenceNode.Attributes["sequenceName"].Value;
                        mNextFunctionName = mCurrentTestName;
                        break;
                    }
                }



            }
            catch (Exception)
            {
                // Every failure is replaced by this exception, so the original cause is not
                // carried along.
                throw new Exception("Fatal error encountered in XMLManager.XmlManager");
            }
        }


        //Gets the next function to process based on the current TestSequence.
        //This routine simply updates and reports back the name of the next function the caller should process
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string GetNextFunctionName()
        {
            bool foundCurrentTestNode = false;

            try
            {

                // For example, with mNextFunctionName "A" and a group holding sequence nodes A and
                // B, the loop stops at A.
                foreach (XmlNode mXTestCaseNode in mXTestSequenceNodeList)
                {
                    if ((string.CompareOrdinal(mXTestCaseNode.Attributes["sequenceName"].Value, mNextFunctionName) == 0))
                    {
                        mXTestSequenceNode = mXTestCaseNode;	//Found the node.  Store it for future use in this routine
                        foundCurrentTestNode = true;
                        break;
                    }
                }

                //Now look within that node and return the name of the function at the current index

                if ((foundCurrentTestNode & (!Information.IsNothing(mXTestSequenceNode))))
                {

                    mXTestCaseNodeList = mXTestSequenceNode.ChildNodes;
                    mTestCaseCount = mXTestCaseNodeList.Count;


                    mCurrentTestName = mXTestSequenceNode.Attributes["sequenceName"].Value;

                    // Continuing the example, if A's entry at index 0 has callFunc="B", then "B"
                    // is returned and becomes the name looked up next time; an index past the
                    // entries throws and yields "".
                    mNextFunctionName = (mXTestCaseNodeList)[mCurrentFunctionIndex].Attributes["callFunc"].Value;

                    return mNextFunctionName;
                }
                else
                {
                    // An empty string means no sequence node has that name.
                    return "";
                }

            }
            catch (Exception ex)
            {
                // Missing attributes or a bad index are swallowed here and reported only as "".
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                return "";
            }
        }
        //Processes the entry at the given (1-based) index of the current test node: raises the command of a "do" entry,
        //or moves to the given function and, if requested, switches to a new test sequence
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal XmlManager.CaseOutcome ProcessCase(int functionIndex)
        {
            bool foundCurrentTestNode = false;            
            XmlNode currentTestNode = null;
            XmlManager.CaseOutcome status = XmlManager.CaseOutcome.InitFailed;

            // Looks up the same sequenceName as GetNextFunctionName, which is the node named by
            // the function it last returned.
            foreach (XmlNode tXTestCaseNode in mXTestSequenceNodeList)
            {
                if ((string.CompareOrdinal(tXTestCaseNode.Attributes["sequenceName"].Value, mNextFunctionName) == 0))
                {
                    currentTestNode = tXTestCaseNode;	//Found the node.  Store it for future use in this routine
                    foundCurrentTestNode = true;
                    break;
                }
            }



            if ((foundCurrentTestNode & (!Information.IsNothing(currentTestNode))))
            {


                XmlNodeList functionNodeList = currentTestNode.ChildNodes;
                string action;


                // Attributes[1] is the entry's second attribute in document order, so position as
                // well as name decides the kind. An index outside the entries, or an entry with a
                // single attribute, throws to the caller, since only the reinitialization is
                // guarded.
                if ((string.CompareOrdinal(functionNodeList[functionIndex - 1].Attributes[1].Name, "do") == 0))
                {
                    // Any do entry yields DoFcn, even when its action is not one of the three
                    // recognized strings.
                    status = XmlManager.CaseOutcome.DoFcn;
                    action = functionNodeList[functionIndex - 1].Attributes[1].Value;
                    if ((string.CompareOrdinal(action, "File pass") == 0))
                    {
                        if (CommandCalled != null)
                            CommandCalled(this, new CommandEventArgs("File pass"));
                    }
                    else if ((string.CompareOrdinal(action, "File abort") == 0))
                    {
                        if (CommandCalled != null)
                            CommandCalled(this, new CommandEventArgs("File abort"));
                    }
                    else if ((string.CompareOrdinal(action, "File fail") == 0))
                    {
                        if (CommandCalled != null)
                            CommandCalled(this, new CommandEventArgs("File fail"));
                    }
                  
                }
                else if ((string.CompareOrdinal(functionNodeList[functionIndex - 1].Attributes[1].Name, "callFunc") == 0))
                {
                    // Converts the 1-based argument, for example 2 becomes index 1, which
                    // GetNextFunctionName uses on its next call.
                    mCurrentFunctionIndex = (functionIndex - 1);
                    status = XmlManager.CaseOutcome.FunctionSuccess;


                    try
                    {
                        // Only a third attribute named exactly nextTestName triggers a switch, and
                        // its value must match a start group's startSequence.
                        if (((functionNodeList[functionIndex - 1].Attributes.Count == 3) && (string.CompareOrdinal(functionNodeList[functionIndex - 1].Attributes[2].Name, "nextTestName") == 0)))
                        {
                            ReinitializeTestSequence(functionNodeList[functionIndex - 1].Attributes[2].Value);
                        }
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        ProjectData.ClearProjectError();
                        // A failure while switching replaces FunctionSuccess, though
                        // mCurrentFunctionIndex has already been changed.
                        return XmlManager.CaseOutcome.InitFailed;
                    }
                    
                }


                return status;

            }
            else
            {
                //Couldn't find the test node, report init failure
                return XmlManager.CaseOutcome.InitFailed;
            }
        }
 
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ReinitializeTestSequence(string newTestSequence)
        {
            //Resets the test sequence portion of the XmlManager to continue testing on another test sequence

            mCurrentTestSequence = newTestSequence;

            // Searches the start groups cached by the constructor and resets the fields as the
            // constructor does; if nothing matches, only mCurrentTestSequence changes and the old
            // sequence list stays in use.
            foreach (XmlNode tStartXTestCasesNode in mStartXTestCasesNodeList)
            {
                string tStartSequence;

                tStartSequence = tStartXTestCasesNode.Attributes["startSequence"].Value;
                if ((string.CompareOrdinal(tStartSequence, mCurrentTestSequence) == 0))
                {
                    mXTestSequenceNodeList = tStartXTestCasesNode.ChildNodes;
                    mXTestSequenceNode = mXTestSequenceNodeList[0];
                    mCurrentTestName = mXTestSequenceNode.Attributes["sequenceName"].Value;
                    mNextFunctionName = mCurrentTestName;
                    // Restarts at the new sequence's first entry, replacing the index ProcessCase
                    // just stored.
                    mCurrentFunctionIndex = 0;
                    break;
                }
            }


        }
    }
		
}
