namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// One Case or Default under a Select: the line to branch to and, for a Case, its value.
    /// </summary>
    public class SelectCaseInfo
    {
        public SelectCaseInfo(int hItemBranch, Expression singleExpr, StatementType stmtType)
        {
            HItemBranch = hItemBranch;
            SingleExpr = singleExpr;
            statementType = stmtType;
        }

        public int HItemBranch { get; private set; }
        public Expression SingleExpr { get; private set; }
        public StatementType statementType { get; private set; }
    }
}
