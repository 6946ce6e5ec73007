/*
 * Holds what the analyzer records when it finds symbols: message handler results with their scope
 * switches, found message symbols, and found methods with scope-switch names. Two list types test
 * membership by symbol name, message number or name plus signature. UserMessageInfo and
 * FoundSymbolInfo copy the incoming list into a new List, so later changes to the caller's list do
 * not reach them. Every type here is marked Serializable.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Elmerio.TD.Compiler.Typhoon
{
    #region Anaylizer Enums and Classes
    /// <summary>
    /// A container class used to hold the result of the information return from an OnGlobalMessage or OnMessage response
    /// </summary>
    [Serializable]
    public class UserMessageInfo
    {
        ISymbol mConstant;
        IList<MessageScopeSwitch> mScopeSwitches;
        bool mIsVirtual;
        bool mIsInherited;
        int mMsgNum;

        public ISymbol Constant { get { return mConstant; } }
        public int MsgNum { get { return mMsgNum; } set { mMsgNum = value; } }

        public IList<MessageScopeSwitch> ScopeSwitches
        {
            get { return mScopeSwitches; }
        }

        public bool IsVirtual { get { return mIsVirtual; } set { mIsVirtual = value; } }

        public bool IsInherited { get { return mIsInherited; } set { mIsInherited = value; } }

        public string EventName { get; set; }

        /// <summary>
        /// Constant has no setter, but ScopeSwitches returns the copied list itself, so its
        /// contents can still be changed through it.
        /// </summary>
        public UserMessageInfo(ISymbol newConstant, IList<MessageScopeSwitch> newScopeSwitches, int newMsgNum)
        {
            mConstant = newConstant;
            mScopeSwitches = new List<MessageScopeSwitch>(newScopeSwitches);
            mMsgNum = newMsgNum;
        }
    }

    [Serializable]
    public struct MessageScopeSwitch
    {
        public ISymbol Symbol;
        public bool IsDirectInherit;

        public MessageScopeSwitch(ISymbol symbol, bool isDirectInherit)
        {
            Symbol = symbol;
            IsDirectInherit = isDirectInherit;
        }
    }

    [Serializable]
    public class UserMessageInfoList : List<UserMessageInfo>
    {
        /// <summary>
        /// Matches by SymbolName rather than by reference, so a different symbol with the same name
        /// counts as present; entries without a constant are skipped. Reading constant.SymbolName
        /// means a null argument throws NullReferenceException.
        /// </summary>
        public bool Contains(ISymbol constant)
        {
            string symbolName = constant.SymbolName;

            foreach (UserMessageInfo umi in this)
            {
                if (umi.Constant != null && umi.Constant.SymbolName == symbolName)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Compares MsgNum only; several entries may share a number, and the first match ends the
        /// scan.
        /// </summary>
        public bool Contains(int nMsgNum)
        {
            foreach (UserMessageInfo umi in this)
            {
                if (umi.MsgNum == nMsgNum)
                {
                    return true;
                }
            }
            return false;
        }
    }
    /// <summary>
    /// A class used to store information regarding a discovered message constant and messages scopeswitches
    /// </summary>
    [Serializable]
    public class FoundMsgSymbolInfo
    {
        ISymbol mMethod;
        ScopeSwitchList mScopeSwitchList;

        public ISymbol Method { get { return mMethod; } }

        public ScopeSwitchList ScopeSwitches
        {
            get { return mScopeSwitchList; }
        }

        public FoundMsgSymbolInfo(ISymbol newMethod, ScopeSwitchList scopeSwitchList)
        {
            mMethod = newMethod;
            // Passes the caller's list to the ScopeSwitchList constructor instead of storing that
            // object itself.
            mScopeSwitchList = new ScopeSwitchList(scopeSwitchList);
        }
    }
    /// <summary>
    /// A container class to hold the discovery of one or more symbols discovered during a search operation.
    /// </summary>
    [Serializable]
    public class FoundSymbolInfo
    {
        ISymbol mMethod;
        IList<string> mScopeSwitches;
        public ISymbol Method { get { return mMethod; } }
        public IList<string> ScopeSwitches
        {
            get { return mScopeSwitches; }
        }
        public FoundSymbolInfo(ISymbol newMethod, IList<string> newScopeSwitches)
        {
            mMethod = newMethod;
            mScopeSwitches = new List<string>(newScopeSwitches);
        }
  

    }

    [Serializable]
    public class FoundSymbolInfoList : List<FoundSymbolInfo>
    {
        /// <summary>
        /// A match needs the same name and the same Signature, so overloads that share a name are
        /// told apart; each stored Method is read as an IFunctionSymbol to get its signature.
        /// </summary>
        public bool Contains(IFunctionSymbol fcnItem)
        {
            string symbolName = fcnItem.SymbolName;
            foreach (FoundSymbolInfo fsi in this)
            {
                if (fsi.Method.SymbolName == symbolName && 
                    (fsi.Method as IFunctionSymbol).Signature == fcnItem.Signature)
                {
                    return true;
                }
            }
            return false;
        }
    }
    
    #endregion
}
