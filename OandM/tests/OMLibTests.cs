/*
 * Exercises OMLib against a data file that each test copies from cygnus.txt into a temporary path
 * and names in the CYGNUS_OM_DATA environment variable. Every OMLib call returns 1 at once and
 * answers later through one of its events. The constructor hooks each event to push its arguments,
 * return code first, onto a shared queue, and Reply takes the next entry. Tests call Register
 * first, because before a successful registration a call answers 202. The values they set are then
 * read back, or found in the data file.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OandM.Tests
{
    /// <summary>
    /// OMLib's calls through the CygnusOM stand-in, each test on its own copy of the stand-in's data.
    /// </summary>
    public class OMLibTests
    {
        private readonly OMLib om = new OMLib();
        /// <summary>
        /// The blocking queue lets the test wait for an answer that arrives after the call has
        /// returned, taking answers in the order the events fired.
        /// </summary>
        private readonly BlockingCollection<object[]> replies = new BlockingCollection<object[]>();
        private readonly string data = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public OMLibTests()
        {
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cygnus.txt"), data);
            // The variable is process-wide, and this assembly runs its tests one after another, so
            // only one copy is named at a time.
            Environment.SetEnvironmentVariable("CYGNUS_OM_DATA", data);
            // Every handler stores the return code first, followed by the event's other arguments
            // in order. Items reads the last element as the payload.
            om.OnSetResult += (rc, f) => replies.Add(new object[] { rc, f });
            om.OnServiceCodeResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnTrunkResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnExtensionResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnVirtualExtResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnAllExtensionNameResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnExtensionNameResult += (rc, ext, name) => replies.Add(new object[] { rc, ext, name });
            om.OnProgramKeyResult += (rc, ext, keys) => replies.Add(new object[] { rc, ext, keys });
            om.OnTextMsgResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnDssKeyResult += (rc, no, items) => replies.Add(new object[] { rc, no, items });
            om.OnAllAgentGroupResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnAgentGroupResult += (rc, ext, items) => replies.Add(new object[] { rc, ext, items });
            om.OnIncomingRingGrpResult += (rc, no, items) => replies.Add(new object[] { rc, no, items });
            om.OnPersonalGreetingResult += (rc, ext, msg) => replies.Add(new object[] { rc, ext, msg });
            om.OnNightModeResult += (rc, items) => replies.Add(new object[] { rc, items });
            om.OnForwardResult += (rc, ext, items) => replies.Add(new object[] { rc, ext, items });
            om.OnFollowMeResult += (rc, ext, items) => replies.Add(new object[] { rc, ext, items });
            om.OnDndResult += (rc, ext, mode) => replies.Add(new object[] { rc, ext, mode });
            om.OnMyTextMsgResult += (rc, ext, no, text) => replies.Add(new object[] { rc, ext, no, text });
        }

        /// <summary>
        /// A call returns 1 at once; its answer comes later through the callback.
        /// </summary>
        private object[] Reply(int started)
        {
            Assert.Equal(1, started);
            object[] reply;
            // Waits up to five seconds, so a missing callback fails the test instead of hanging
            // it.
            Assert.True(replies.TryTake(out reply, 5000), "no answer");
            return reply;
        }

        /// <summary>
        /// Registers with the accepted port, destination and login, and expects return code 1.
        /// </summary>
        private void Register() => Assert.Equal(1, Reply(om.Register("127.0.0.1", "8010", false, 4, "201", "1234"))[0]);

        private T Items<T>(int started, int rc = 1)
        {
            object[] reply = Reply(started);
            Assert.Equal(rc, reply[0]);
            // The payload is the last argument, whatever the event's arity. The rc parameter lets
            // a caller expect another return code.
            return (T)reply[reply.Length - 1];
        }

        [Fact]
        public void Register_ChecksAddressPortDestinationAndLogin()
        {
            // Changing only the port or only the host gets 201, and destination 1 gets 205. A
            // wrong password gets 202 along with OM_REGISTCYGNUSDATA, and until a registration
            // succeeds, GetExtensionName also answers 202.
            Assert.Equal(201, Reply(om.Register("127.0.0.1", "9999", false, 4, "201", "1234"))[0]);
            Assert.Equal(202, Reply(om.GetExtensionName("201"))[0]);
            Assert.Equal(201, Reply(om.Register("pbx.example", "8010", false, 4, "201", "1234"))[0]);
            Assert.Equal(205, Reply(om.Register("127.0.0.1", "8010", false, 1, "201", "1234"))[0]);
            Assert.Equal(new object[] { 202, OMLib.OM_REGISTCYGNUSDATA }, Reply(om.Register("127.0.0.1", "8010", false, 4, "201", "wrong")));
            Register();
            Assert.Equal(new object[] { 1, "201", "Front" }, Reply(om.GetExtensionName("201")));
            // An extension absent from the data answers 200.
            Assert.Equal(200, Reply(om.GetExtensionName("999"))[0]);
        }

        [Fact]
        public void ExtensionValues_AreSetAndReadBack()
        {
            Register();
            // Some set calls answer with the return code plus a constant naming the operation.
            Assert.Equal(new object[] { 1, OMLib.OM_SETEXTENSIONNAME }, Reply(om.SetExtensionName("202", "Reception")));
            // The name comes back cut to six characters.
            Assert.Equal("Recept", Reply(om.GetExtensionName("202"))[2]);
            Assert.Equal(1, Reply(om.SetDoNotDisturb("202", (uint)OMDnDMode.All))[0]);
            // OMDnDMode.All reads back as 7.
            Assert.Equal(new object[] { 1, "202", 7 }, Reply(om.GetDoNotDisturb("202")));
            Assert.Equal(1, Reply(om.SetPersonalGreetingMessage("202", 5))[0]);
            Assert.Equal(new object[] { 1, "202", 5 }, Reply(om.GetPersonalGreetingMessage("202")));
            Assert.Equal(1, Reply(om.SetMyTextMessage("202", 4, "Back soon"))[0]);
            Assert.Equal(new object[] { 1, "202", 4, "Back soon" }, Reply(om.GetMyTextMessage("202")));
            Assert.Equal(new object[] { 1, OMLib.OM_SETDISPLAYLANGUAGE }, Reply(om.SetDisplayLanguage("202", 2)));
            // All the values set above end up on the extension's line in the data file, separated
            // by bars.
            Assert.Contains("ext|202|2222|Recept||2|7|5|4|Back soon|0", File.ReadAllLines(data));

            // A display language of 16, like a DnD mode of 8 below, is rejected with 101.
            Assert.Equal(101, Reply(om.SetDisplayLanguage("202", 16))[0]);
            Assert.Equal(101, Reply(om.SetDoNotDisturb("202", 8))[0]);
            Assert.Equal(200, Reply(om.SetDoNotDisturb("999", 1))[0]);
        }

        [Fact]
        public void KeysAndMessages_AreSetAndReadBackWithTheirLayouts()
        {
            Register();
            var keys = new[] { new ButtonDef { ButtonNo = 9, FunctionNo = "27", ExpansionData = "5550100", FunctionName = "Pizza" },
                               new ButtonDef { ButtonNo = 10, FunctionNo = "03", ExpansionData = "", FunctionName = "" } };
            Assert.Equal(1, Reply(om.SetProgrammableKeys("201", keys))[0]);
            ButtonDef[] read = Items<ButtonDef[]>(om.GetProgrammableKeys("201"));
            // All 40 keys come back, numbered 1 to 40. The two keys set on buttons 9 and 10 sit at
            // indexes 8 and 9, and key 4 still carries the data it had before.
            Assert.Equal(40, read.Length);
            Assert.Equal(Enumerable.Range(1, 40).Select(n => (uint)n), read.Select(k => k.ButtonNo));
            Assert.Equal(keys, read.Skip(8).Take(2));
            Assert.Equal("202", read[3].ExpansionData);

            Assert.Equal(1, Reply(om.SetDssKeys(2, keys))[0]);
            Assert.Equal(keys, Items<ButtonDef[]>(om.GetDssKeys(2)));
            // DSS number 33 is rejected with 101, as are text number 21 and forward condition 6
            // below.
            Assert.Equal(101, Reply(om.SetDssKeys(33, keys))[0]);

            var texts = new[] { new TextMsgDef { TxtNo = 3, TxtData = "Gone home" }, new TextMsgDef { TxtNo = 1, TxtData = "Busy" } };
            Assert.Equal(1, Reply(om.SetTextMessages(texts))[0]);
            TextMsgDef[] messages = Items<TextMsgDef[]>(om.GetTextMessages());
            // Setting messages 3 and 1 leaves message 2 as it was, so all three come back.
            Assert.Equal(new[] { "Busy", "Out to lunch", "Gone home" }, messages.OrderBy(m => m.TxtNo).Select(m => m.TxtData));
            Assert.Equal(101, Reply(om.SetTextMessages(new[] { new TextMsgDef { TxtNo = 21, TxtData = "x" } }))[0]);
        }

        [Fact]
        public void ForwardingAndGroups_AreSetAndReadBack()
        {
            Register();
            var forwards = new[] { new ForwardDef { Number = "202", Condition = (uint)OMForwardMode.Busy }, new ForwardDef { Number = "5551234", Condition = (uint)OMForwardMode.NoAnswer } };
            Assert.Equal(1, Reply(om.SetCallForward("201", forwards))[0]);
            Assert.Equal(forwards, Items<ForwardDef[]>(om.GetCallForward("201")));
            Assert.Equal(101, Reply(om.SetCallForward("201", new[] { new ForwardDef { Number = "1", Condition = 6 } }))[0]);

            Assert.Equal(1, Reply(om.SetFollowMe("201", true, new[] { "202", "203" }))[0]);
            Assert.Equal(new[] { "202", "203" }, Items<string[]>(om.GetFollowMe("201")));

            var acd = new[] { new AcdModeDef { Mode = 2, ACDGroupNo = 5 }, new AcdModeDef { Mode = 1, ACDGroupNo = 64 } };
            Assert.Equal(1, Reply(om.SetAcdGroupAssignments("201", acd))[0]);
            Assert.Equal(acd, Items<AcdModeDef[]>(om.GetAcdGroupAssignments("201")));
            // Each extension's assignments are packed into flags. Group 5 with mode 2 shows as the
            // value 2 in flags[1], flags[0] stays 0, and group 64 with mode 1 shows as bit 24 of
            // flags[15].
            AllAcdModeDef agent = Items<AllAcdModeDef[]>(om.GetAllAcdGroupAssignments()).Single(a => a.ExtNo == "201");
            Assert.Equal(new uint[] { 2u << 0, 0 }, new[] { agent.flags[1], agent.flags[0] });
            Assert.Equal(1u << 24, agent.flags[15]);

            var rings = new[] { new IncomingRingGroupDef { Mode = 1, ACDGroupNo = 3, NightAnnouncement = 2, PriorityData = (uint)OMPriority.High } };
            Assert.Equal(1, Reply(om.SetIncomingRingAssignments(7, rings))[0]);
            Assert.Equal(rings, Items<IncomingRingGroupDef[]>(om.GetIncomingRingAssignments(7)));

            var night = new[] { new OpModeDef { Mode = 3, GroupNo = 1 }, new OpModeDef { Mode = 2, GroupNo = 4 } };
            Assert.Equal(1, Reply(om.SetNightModeSwitching(night))[0]);
            Assert.Equal(night, Items<OpModeDef[]>(om.GetNightModeSwitching()));
        }

        [Fact]
        public void SystemLists_AreRead()
        {
            Register();
            // These lists come from the copied data file, so the expected values follow its
            // contents.
            Assert.Equal(new[] { "*11", "*12" }, Items<ServiceCodeDef[]>(om.GetServiceCodes()).Select(c => c.ServiceCode));
            Assert.Equal(new[] { 1, 2 }, Items<int[]>(om.GetTrunkDefinitions()));
            Assert.Equal(new[] { "201", "202", "203" }, Items<string[]>(om.GetExtensionDefinitions()));
            Assert.Equal(new[] { "301" }, Items<string[]>(om.GetVirtualExtensions()));
            AllExtNamesDef[] names = Items<AllExtNamesDef[]>(om.GetAllExtensionName());
            Assert.Equal(new[] { "Front", "Sales", "Office" }, names.Select(n => n.Name));
            // NameFullChar holds the long form of the name: Front Desk for Front.
            Assert.Equal("Front Desk", names[0].NameFullChar);
        }
    }
}
