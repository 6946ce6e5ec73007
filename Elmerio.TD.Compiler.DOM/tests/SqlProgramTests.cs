/*
 * Compiles a SAL library with one function that connects to a PostgreSQL database through an ODBC
 * sql.ini, creates and fills a table, and fetches it back through bind variables. A failing
 * statement in that function is caught by When SqlError. The library is then assembled and the
 * function invoked by reflection. The expected string carries the last fetched item, the handled
 * error and the sum of the quantities.
 */
using System;
using System.IO;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class SqlProgramTests
    {
        [Fact]
        public void ProgramInsertsAndFetchesThroughItsVariables()
        {
            // The database the program names, in the sql.ini the test configuration points at.
            string dir = Path.Combine(Path.GetTempPath(), "domsql" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "sql.ini"), "[win32client.dll]\ncomdll=sqlodb32\n\n[odbcrtr]\n" +
                "remotedbname=PGCMP,Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=saltest\n");
            // The sql.ini just written lies in this folder. The test needs a server at the address
            // it names, or RunSql returns 'no connection' and the assertion fails.
            Directory.SetCurrentDirectory(dir);

            ProgramBuilder b = new ProgramBuilder("SqlLib", CompileTarget.Library);
            b.Var(b.App, "gsLast", Datatype.String, false, 0);
            b.Var(b.App, "gnTotal", Datatype.Decimal, false, 1);
            // The function takes no parameters. The locals follow as name, type pairs, and hSql is
            // the handle every Sql call uses.
            CodeBlock code = b.Function("RunSql", Datatype.String, new object[0], "hSql", Datatype.DataObject,
                "nLine", Datatype.Decimal, "sItem", Datatype.String, "nQty", Datatype.Decimal, "nInd", Datatype.Decimal);
            b.Line(code, StatementType.Set, "SqlDatabase = 'PGCMP'");
            b.Line(code, StatementType.Set, "SqlUser = 'sal'");
            b.Line(code, StatementType.Set, "SqlPassword = 'sal'");
            b.Line(b.Line(code, StatementType.If, "NOT SqlConnect(hSql)"), StatementType.Return, "'no connection'");
            b.Line(code, StatementType.Call, "SqlPrepareAndExecute(hSql, 'DROP TABLE IF EXISTS cmp_items')");
            b.Line(code, StatementType.Call, "SqlPrepareAndExecute(hSql, 'CREATE TABLE cmp_items (line integer, item varchar(20), qty decimal(8,2))')");
            b.Line(code, StatementType.Set, "nLine = 1");
            CodeLine loop = b.Line(code, StatementType.While, "nLine <= 3");
            b.Line(loop, StatementType.Set, "sItem = 'item' || SalNumberToStrX(nLine, 0)");
            // The three passes give quantities 2.5, 5 and 7.5, which sum to 15.
            b.Line(loop, StatementType.Set, "nQty = nLine * 2.5");
            b.Line(loop, StatementType.Call, "SqlPrepareAndExecute(hSql, 'INSERT INTO cmp_items VALUES (:nLine, :sItem, :nQty)')");
            b.Line(loop, StatementType.Set, "nLine = nLine + 1");
            b.Line(code, StatementType.Call, "SqlCommit(hSql)");
            // Each fetched row overwrites nLine, gsLast and nQty. After the loop gsLast holds
            // 'item3', and gnTotal, summed in the loop below, holds 15.
            b.Line(code, StatementType.Call, "SqlPrepareAndExecute(hSql, 'SELECT line, item, qty FROM cmp_items ORDER BY line INTO :nLine, :gsLast, :nQty')");
            loop = b.Line(code, StatementType.While, "SqlFetchNext(hSql, nInd)");
            b.Line(loop, StatementType.Set, "gnTotal = gnTotal + nQty");
            // The bad statement's error is taken by When SqlError, whose Return makes the call FALSE.
            b.Line(b.Line(code, StatementType.SqlCatch, "SqlError"), StatementType.Return, "FALSE");
            // The failing SELECT returns FALSE through the handler, so ' handled' is appended to
            // gsLast.
            b.Line(b.Line(code, StatementType.If, "NOT SqlPrepareAndExecute(hSql, 'SELECT nothing FROM cmp_nowhere')"), StatementType.Set, "gsLast = gsLast || ' handled'");
            b.Line(code, StatementType.Call, "SqlDisconnect(hSql)");
            b.Line(code, StatementType.Return, "gsLast || ' ' || SalNumberToStrX(gnTotal, 1)");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(dir).GetType("SqlLib.SAL_Globals");

            // RunSql declares no parameters, yet Invoke must pass one null argument for the
            // trailing parameter the compiled function has. 15 printed with one decimal gives
            // '15.0'.
            Assert.Equal("item3 handled 15.0", globals.GetMethod("RunSql").Invoke(null, new object[1]));
        }
    }
}
