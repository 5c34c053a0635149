/*
 * Tests the evrilix.cRM.COM wrappers against an in-process cRM.Application object, so every call
 * crosses from a wrapper into that object and the results can be checked on either side. The
 * constructor registers the object under "cRM.Application" before any wrapper attaches, and xUnit
 * builds a new class instance per test, so each test starts from fresh sample data. Most tests log
 * in first, because projects, views, time manager and users are reached through the returned
 * Project. RunScript hosts the same object inside the C# script engine and collects what the
 * script reports through Host.Call. The "CSharpScript" collection keeps these tests from running
 * in parallel with other tests in that collection.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using evrilix.cRM.COM;
using Xunit;
using zaltaRix;
using Record = evrilix.cRM.COM.Record;

namespace cRMCOMTests
{
    // The wrappers against the stand-in registered as the running "cRM.Application".
    [Collection("CSharpScript")]
    public class CrmComTests
    {
        readonly cRM.Application app = new cRM.Application();
        readonly cRMApplication crm;

        public CrmComTests()
        {
            // Registration has to come before the wrapper is built, because GetActiveobject looks
            // the name up in this table; NoRunningInstance_Throws shows the failure when it is
            // missing.
            ActiveObjects.Table.Register("cRM.Application", app);
            crm = new cRMApplication(EApplicationStartType.GetActiveobject);
        }

        /// <summary>
        /// Valid sample credentials for user "anna"; a second call in the same test throws, as
        /// Login_OpensView checks.
        /// </summary>
        Project Login() { return crm.Login("Demo", "anna", "a1"); }

        static string TempFile(string text)
        {
            string f = Path.GetTempFileName();
            File.WriteAllText(f, text);
            return f;
        }

        [Fact]
        public void Attach_ReadsAppInfo()
        {
            // The application object lives in the test process, so its reported process id is this
            // process's id.
            uint pid = (uint)Process.GetCurrentProcess().Id;
            Assert.Equal("cRM", crm.AppTitle);
            Assert.Equal(pid, crm.ProcessID);
            Assert.Equal(3, crm.Edition);
            // Attaching by process id reaches the same object as attaching by name.
            Assert.Equal(pid, new cRMApplication(pid, false).ProcessID);
            Assert.Equal("cRM", new cRMApplication(EApplicationStartType.CreateAlwaysNewInstance).AppTitle);
        }

        [Fact]
        public void NoRunningInstance_Throws()
        {
            // Undoes the constructor's registration, so the active-object lookup finds nothing and
            // the wrapper throws ArgumentNullException.
            ActiveObjects.Table.Revoke("cRM.Application");
            Assert.Throws<ArgumentNullException>(() => new cRMApplication(EApplicationStartType.GetActiveobject));
        }

        [Fact]
        public void Login_OpensView()
        {
            // A wrong password returns null rather than throwing, and it does not count as a
            // login: the next Login() still succeeds.
            Assert.Null(crm.Login("Demo", "anna", "wrong"));
            Project p = Login();
            Assert.Equal("Demo", p.Name);
            Assert.Throws<InvalidOperationException>(() => Login());
            View v = p.OpenNewViewByName("Address");
            // The sample Address view holds three rows.
            Assert.Equal(3, v.RecCount);
            Assert.Equal("Address", p.ActiveViews.ActiveView.Name);
        }

        [Fact]
        public void ListViews_ItemByTagIDActivatesAndReturnsTaggedView()
        {
            Project p = Login();
            // The tag is set on the first view before a second view is opened, so the second view
            // is active when the lookup runs.
            p.OpenNewViewByName("Address").TagID = "browser";
            p.OpenNewViewByName("Documents");
            Assert.Equal("Address", p.ActiveViews.ItemByTagID("browser").Name);
            // Looking up by tag also makes that view active again, replacing Documents.
            Assert.Equal("Address", p.ActiveViews.ActiveView.Name);
            Assert.Null(p.ActiveViews.ItemByTagID("none"));
        }

        [Fact]
        public void RecordSet_FilterMoveEditSaveDelete()
        {
            View v = Login().OpenNewViewByName("Address");
            RecordSet rs = v.CurrentRecordSet;
            // Two of the three sample addresses are in Berlin, and the filter leaves the record
            // set on the first match.
            Assert.True(rs.SetFilterByFieldName("City", "Berlin", 0, 0));
            Assert.Equal(2, rs.RecCount);
            Assert.Equal("Alpha GmbH", rs.CurrentRecord.GetContentsByName("Company"));
            Assert.True(rs.MoveNext());
            Record r = rs.CurrentRecord;
            Assert.Equal("Gamma KG", r.GetContentsByName("Company"));
            // MoveNext returns false once the second and last match is current.
            Assert.False(rs.MoveNext());
            // Because of &&, Save runs only if setting the field succeeded.
            Assert.True(r.SetContentsByName("Phone", "030 999") && r.Save());
            // The search string has no space, yet it finds the number stored as "030 999", the
            // Gamma KG row with ID 3.
            Assert.True(rs.FindRecordByPhoneNumber("030999", true));
            Assert.Equal("3", rs.CurrentRecord.GetContentsByName("ID"));

            Record n = rs.NewRecord();
            n.SetContentsByName("Company", "Delta");
            Assert.True(n.Save());
            // A new record gets the next ID: the sample rows are 1 to 3, so Delta gets 4.
            Assert.Equal("4", n.GetContentsByName("ID"));
            // The view count ignores the Berlin filter on rs: three rows plus Delta gives 4, and
            // the delete brings it back to 3.
            Assert.Equal(4, v.RecCount);
            Assert.True(n.Delete());
            Assert.Equal(3, v.RecCount);
        }

        [Fact]
        public void TimeManager_AppointmentAndToDoWithAttendeesAndCategory()
        {
            TimeManager tm = Login().TimeManager;
            Appointment a = tm.Appointments.Add();
            a.Subject = "Meeting";
            a.AllDayEvent = true;
            // An attendee added without arguments is the logged-in user, anna, and a new category
            // is named "Customer".
            Assert.Equal("anna", a.Attendees.Add().Name);
            Assert.Equal("Customer", a.Categories.Add().Name);
            Assert.True(a.Save());
            // Looking the appointment up again by UniqueID checks that Save stored subject,
            // all-day flag and attendees.
            Appointment found = tm.Appointments.ItemByUniqueID(a.UniqueID);
            Assert.True(found.AllDayEvent);
            Assert.Equal("Meeting", found.Subject);
            Assert.Equal("anna", found.Attendees.ItemByName("anna").Name);
            Assert.True(found.Remove());
            Assert.Equal(0, tm.Appointments.Count);

            ToDo t = tm.ToDos.Add();
            // Successive Add calls on attendees give anna first and then ben, so the to-do ends up
            // with two attendees.
            t.Attendees.Add();
            Assert.Equal("ben", t.Attendees.Add().Name);
            t.Save();
            Assert.True(tm.ToDos.SetFilter(1, "", "", "anna"));
            Assert.Equal(2, tm.ToDos.Item(0).Attendees.Count);
            Assert.True(tm.ToDos.Item(0).Attendees.RemoveByName("anna"));
            Assert.True(tm.ToDos.Remove(0));
            Assert.Equal(0, tm.ToDos.Count);
        }

        [Fact]
        public void Users_AndCompanyInfo()
        {
            Project p = Login();
            Assert.Equal(2, p.Users.Count);
            // Item is zero-based: index 1 is the second user, ben.
            Assert.Equal("ben", p.Users.Item(1).LoginName);
            Assert.Equal("anna@example.com", p.Users.CurrentUser.Email);
            Assert.Equal("Demo GmbH", p.CompanyInfo.Company);
            Assert.Equal("Berlin", p.CompanyInfo.City);
        }

        [Fact]
        public void DocMngr_AppendsDocument()
        {
            Project p = Login();
            // The document is linked to Address record "2" and stores the temp file's text as its
            // content.
            Record doc = p.DocMngr.AppendFileExt2("Address", "2", "Documents", TempFile("offer text"), "Offer");
            Assert.Equal("2", doc.GetContentsByName("AddressID"));
            Assert.Equal("offer text", doc.GetContentsByName("Content"));
            // A missing file returns null and leaves error code 2 in LastError.
            Assert.Null(p.DocMngr.AppendFileExt2("Address", "2", "Documents", "/nonexistent.txt", "x"));
            Assert.Equal(2, p.DocMngr.LastError.ErrorCode);
        }

        [Fact]
        public void PhoneManager_DialSmsCallList()
        {
            Login();
            PhoneManager pm = crm.PhoneManager;
            pm.Dial("040 222");
            // Dialing the same number twice adds one call-list entry whose retry count is 2.
            pm.Dial("040 222");
            pm.SendSMS("0170 1", "Hallo");
            // The SMS is checked directly on the application object, stored as "number: text".
            Assert.Equal(new[] { "0170 1: Hallo" }, app.phonemanager.SentSms);
            Assert.Equal(1, pm.CallList.Count);
            CallItem call = pm.CallList.Item(0);
            Assert.Equal(2, call.DialRetriesCount);
            Assert.True(call.GotoRecord());
            call.Remove();
            Assert.Equal(0, pm.CallList.Count);
        }

        [Fact]
        public void DialogForm_FiresFunctionEvent()
        {
            DialogForm form = crm.DialogForm;
            int fired = 0;
            // The dialog is set up in order: start the function list, define the "OK" button, bind
            // its handler, then show it.
            form.DefineFctStart();
            form.DefineFct("OK", "", false, true, 0);
            form.BindFctHandler("OK", () => fired++);
            form.Show();
            // Click on the application's dialog presses the button as a user would and runs the
            // bound handler.
            Assert.True(app.DialogForm.Click("OK"));
            Assert.Equal(1, fired);
            // After Dispose, a further press no longer reaches the handler, so the count stays at
            // 1.
            form.Dispose();
            app.DialogForm.Click("OK");
            Assert.Equal(1, fired);
        }

        [Fact]
        public void DialogForm_SizableReadsBackFalse()
        {
            DialogForm form = crm.DialogForm;
            form.Sizable = true;
            Assert.True(form.Sizable);
            form.Sizable = false;
            Assert.False(form.Sizable);
        }

        [Fact]
        public void HostApp_MailSubjectAndAttachments()
        {
            // The mail is filled in on the raw host object and then read back through the
            // HostAppApplication wrapper.
            var host = new cRM.HostApp();
            host.Mail.Subject = "Angebot";
            host.Mail.Attachments.List.Add(new cRM.Attachment { Name = "a.pdf", Content = "pdf" });
            Mail mail = new HostAppApplication(host).Mail;
            Assert.Equal("Angebot", mail.Subject);
            Assert.Equal(1, mail.Attachments.Count);
            string f = Path.GetTempFileName();
            // SaveAs writes the attachment's Content into the given file.
            Assert.True(mail.Attachments.Item(0).SaveAs(f));
            Assert.Equal("pdf", File.ReadAllText(f));
        }

        [Fact]
        public void SQLShell_CommandAndLastError()
        {
            // The shell works directly on the first project's tables, so the changes show up in
            // its view configs.
            var shell = new SQLShellApplication(new cRM.SQLShell(app.Projects[0]));
            // The raw command returns the affected row count: one sample address is in Hamburg,
            // leaving two rows.
            Assert.Equal(1, shell.ExecuteCommandRaw("DELETE FROM Address WHERE City = 'Hamburg'"));
            Assert.Equal(2, app.Projects[0].ViewConfigs.ItemByName("Address").Rows.Count);
            // An unsupported statement returns -1 and puts "Syntax error" into LastError.
            Assert.Equal(-1, shell.ExecuteCommandRaw("DROP TABLE Address"));
            Assert.Equal("Syntax error", shell.LastError.ErrorText);
        }

        // Runs a script in the engine's own domain with the named host objects (cRM, SQLShell) of the stand-in;
        // Host.Call records its arguments, Host.Click presses a button of the stand-in's dialog.
        List<string> RunScript(string script, params string[] hostObjects)
        {
            var calls = new List<string>();
            var errors = new List<string>();
            var w = new CSharpScriptManagedWrapper();
            // Compiled scripts are cached in a fixed folder under the temp path.
            w.SetOption("evrilixCSharpScriptCacheDir", Path.Combine(Path.GetTempPath(), "csscript_crm"));
            // With the error-callback option on and the callback added, compile errors reach the
            // ErrorHandlers below, which the Assert.Empty on the collected messages depends on.
            w.SetOption("evrilixCSharpScriptUseErrorCallback", "true");
            w.AddErrorCallback();
            w.InitializeDomain(2);
            // "cRM" is bound to the application object; any other name gets a new SQLShell over
            // the first project.
            foreach (string name in hostObjects)
                w.AddHostObject(name, name == "cRM" ? (object)app : new cRM.SQLShell(app.Projects[0]), (uint)Process.GetCurrentProcess().Id);
            w.AddMethod("Host", "Call");
            w.AddMethod("Host", "Click");
            // Answers Host.Click with the dialog's result and returns null for any other name; the
            // expected lists in the tests never contain a Host.Click entry.
            w.GetCSharpScriptUnmanagedWrapper().FunctionHandlers.Add((o, n, p) => n == "Click" ? app.DialogForm.Click((string)p[0]) : (object)null);
            // Records each Host.Call's arguments joined by commas, e.g. Host.Call("cRM", "Ben", 3)
            // becomes "cRM,Ben,3".
            w.GetCSharpScriptUnmanagedWrapper().FunctionHandlers.Add((o, n, p) => { calls.Add(string.Join(",", p)); return null; });
            w.GetCSharpScriptUnmanagedWrapper().ErrorHandlers.Add((t, l, pos, m) => errors.Add(m));
            // The include directive references the assembly holding cRM.Application, so the script
            // can use Project, View and the other types by name.
            w.LoadScript("<!--#include ref=\"" + typeof(cRM.Application).Assembly.Location + "\"-->\n" + script);
            Assert.Empty(errors);
            return calls;
        }

        [Fact]
        public void CSharpScript_UsesCrm()
        {
            // ben's first name is "Ben", and the Address view holds three rows.
            Assert.Equal(new[] { "cRM,Ben,3" }, RunScript("Project p = cRM.Login(\"Demo\", \"ben\", \"b2\");\n"
                + "Host.Call(cRM.AppTitle, p.Users.CurrentUser.FirstName, p.OpenNewViewByName(\"Address\").RecCount);", "cRM"));
        }

        [Fact]
        public void CSharpScript_ListsOfCrm()
        {
            Assert.Equal(new[] { "2,ben,1" }, RunScript("Project p = cRM.Login(\"Demo\", \"anna\", \"a1\");\n"
                + "Appointment a = p.TimeManager.Appointments.Add();\na.Subject = \"Visit\";\na.Save();\n"
                + "Host.Call(p.Users.Count, p.Users.Item(1).LoginName, p.TimeManager.Appointments.Count);", "cRM"));
            // Checks that the appointment saved in the script reached the application object.
            Assert.Equal("Visit", app.Projects[0].timemanager.Appointments.Item(0).Subject);
        }

        [Fact]
        public void CSharpScript_DialogHandlerIsCalled()
        {
            // The handler's Host.Call is recorded first, then the Click result, True.
            Assert.Equal(new[] { "OK pressed", "True" }, RunScript("DialogForm f = cRM.DialogForm;\nf.DefineFctStart();\n"
                + "f.DefineFct(\"OK\", \"\", false, true, 0);\nf.BindFctHandler(\"OK\", () => Host.Call(\"OK pressed\"));\nf.Show();\n"
                + "Host.Call(Host.Click(\"OK\"));", "cRM"));
        }

        [Fact]
        public void CSharpScript_SQLShellAlone()
        {
            Assert.Equal(new[] { "1" }, RunScript("Host.Call(SQLShell.ExecuteCommandRaw(\"UPDATE Address SET City = 'Potsdam' WHERE ID = '3'\"));", "SQLShell"));
            // Rows[2] is the third row, the one with ID 3.
            Assert.Equal("Potsdam", app.Projects[0].Config("Address").Rows[2]["City"]);
        }
    }
}
