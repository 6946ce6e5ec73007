/*
 * MessageConverter.ValidateMessage answers through its ref parameters: whether a message number
 * exists, whether the given window type supports it, and the runtime event and message name it
 * maps to. Initialize must run before the first lookup. The same variables are reused for every
 * call.
 */
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    public class MessageTests
    {
        [Fact]
        public void MessagesAreValidatedAgainstTheWindowType()
        {
            MessageConverter.Initialize();
            bool exists = false, supported = false;
            string runtimeEvent = "", name = "";

            // 0x2006 on a Button exists and is supported, and maps to the Clicked event with the
            // name SAM_Click.
            MessageConverter.ValidateMessage(0x2006, Datatype.Button, ref exists, ref supported, ref runtimeEvent, ref name, 1);
            Assert.True(exists);
            Assert.True(supported);
            Assert.Equal("Clicked", runtimeEvent);
            Assert.Equal("SAM_Click", name);

            // A window type may name the message's event its own way, as the runtime classes do.
            MessageConverter.ValidateMessage(8199, Datatype.ChildGrid, ref exists, ref supported, ref runtimeEvent, ref name, 1);
            Assert.Equal("FetchedRow", runtimeEvent);
            MessageConverter.ValidateMessage(8199, Datatype.ColumnString, ref exists, ref supported, ref runtimeEvent, ref name, 1);
            Assert.Equal("FetchRow", runtimeEvent);
            MessageConverter.ValidateMessage(8257, Datatype.Button, ref exists, ref supported, ref runtimeEvent, ref name, 1);
            Assert.Equal("ActivateForm", runtimeEvent);

            // A message can exist and still be unsupported for a window type, as on this Form.
            MessageConverter.ValidateMessage(0x2001, Datatype.Form, ref exists, ref supported, ref runtimeEvent, ref name, 1);
            Assert.True(exists);
            Assert.False(supported);

            // A number the converter does not know leaves both flags false.
            MessageConverter.ValidateMessage(0x7777, Datatype.Form, ref exists, ref supported, ref runtimeEvent, ref name, 1);
            Assert.False(exists);
            Assert.False(supported);
        }
    }
}
