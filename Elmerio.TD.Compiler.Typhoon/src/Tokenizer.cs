/*
 * Splits an input string into a TokenList by skipping whitespace and handing each remaining
 * stretch to Token.Tokenize, which moves the position past the token it reads. The list is created
 * only inside Tokenize, so Tokenize must run before Tokens or ToString are used.
 */
using System.Security.Permissions;

using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;


namespace Elmerio.TD.Compiler.Typhoon
{
	//=======================================================================================
	//	The Tokenizer Class
	//=======================================================================================
	public class Tokenizer
	{
		private const int ANSI_SPACE = 32;
		private const int ANSI_TAB = 9;
		private const int ANSI_CR = 13;
		private const int ANSI_NEWLINE = 10;

		//===================================================================================
		//	MEMBER:
		//===================================================================================
		private TokenList mcTokens;

		//===================================================================================
		//	Properties:
		//===================================================================================
		public TokenList Tokens
		{
			get { return mcTokens; }
		}

		//==================================================================================
		public bool Tokenize(string strInput)
		{
			// Eats the whitespace and then calls Token.Tokenize.
			int lStart;
			// Despite its name, bError is true while tokenizing succeeds. A false result from
			// Token.Tokenize ends the loop and is returned, and the tokens read so far are kept.
			bool bError = true;

			lStart = 0;
			int lLength = strInput.Length;

			//--create a new token list
			mcTokens = new TokenList();
			// An empty input skips the loop and returns true with an empty list.
			while (lStart < lLength && bError != false)
			{
				bError = EatWhiteSpace(strInput, lStart, ref lStart);
				// Trailing whitespace can leave lStart at the end of the input, in which case no
				// token is created.
				if (lStart < lLength)
				{
					Token cToken = new Token();
					bError = cToken.Tokenize(strInput, lStart, ref lStart);
					if (bError)
					{
						//ok!- good token
						mcTokens.Add(cToken);
					}
				}
			}
			return bError;
		}

		//==================================================================================
		public override string ToString()
		{
			string text = "";
			foreach (Token cTok in mcTokens)
			{
				// Each token is preceded by a CR LF pair, so a non-empty result starts with a line
				// break and an empty list gives an empty string.
				text += "\r\n" + cTok.ToString();
			}
			return text;
		}

		//==================================================================================
		// METHOD: EatWhiteSpace.....
		//==================================================================================
		private bool EatWhiteSpace(string strInput, int lStartPos, ref int lEndPos)
		{
			int nCtr;

			int lenInput = strInput.Length;
			nCtr = lStartPos;
			bool bNotFoundNonWhiteSpace = false;
			// For input made of two spaces, a tab and then ab, a scan starting at 0 stops at the a
			// and sets lEndPos to 3; the method returns true in every case.
			while (nCtr < lenInput && !bNotFoundNonWhiteSpace)
			{
				switch (Tokenizer.Asc(strInput[nCtr]))
				{
					case ANSI_SPACE:
					case ANSI_TAB:
					case ANSI_NEWLINE:
					case ANSI_CR:
						nCtr++;
						break;
					default:
						bNotFoundNonWhiteSpace = true;
						break;
				}
			}
			lEndPos = nCtr;
			return true;
		}
		internal static int Asc(char chr)
		{
			//convert a unicode character to ANSI value.
			return chr;
		}
	}
}
