/*
 * Exercises DataElement's loading, searching, editing and saving against real files in a temporary
 * folder of its own. xUnit makes a new instance for each test, so the constructor gives every test
 * a fresh folder holding the DTD that each written document names in Header, and Dispose deletes
 * the folder with all it holds. Write puts the header before a body and returns the path. Load
 * reads that path with LoadFromFile's default settings, which the tests expect to validate against
 * the DTD.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;
using Galtarix.RENLETEC.Xml;
using Xunit;

namespace Galtarix.Tests
{
    public class DataElementTests : IDisposable
    {
        /// <summary>
        /// Catalog may hold any number of Item elements. Item must have Id, while Count and Done
        /// are optional. The bad files below each break one of these rules.
        /// </summary>
        const string Dtd =
            "<!ELEMENT Catalog (Item*)>\n" +
            "<!ELEMENT Item (#PCDATA)>\n" +
            "<!ATTLIST Item Id CDATA #REQUIRED Count CDATA #IMPLIED Done CDATA #IMPLIED>\n";
        /// <summary>
        /// The DOCTYPE names catalog.dtd by a relative path, which is resolved against the
        /// document's own location, so the DTD has to sit in the same folder as the documents.
        /// </summary>
        const string Header = "<?xml version=\"1.0\"?>\n<!DOCTYPE Catalog SYSTEM \"catalog.dtd\">\n";

        /// <summary>
        /// The dashless GUID makes the folder name unique, so instances and earlier runs never
        /// share files.
        /// </summary>
        readonly string m_strDir = Path.Combine(Path.GetTempPath(), "001tests_" + Guid.NewGuid().ToString("N"));

        public DataElementTests()
        {
            Directory.CreateDirectory(m_strDir);
            File.WriteAllText(Path.Combine(m_strDir, "catalog.dtd"), Dtd);
        }

        public void Dispose() => Directory.Delete(m_strDir, true);

        /// <summary>
        /// A file of the same name is overwritten, so a test can rewrite a document under one name.
        /// </summary>
        string Write(string strName, string strBody)
        {
            string strPath = Path.Combine(m_strDir, strName);
            File.WriteAllText(strPath, Header + strBody);
            return strPath;
        }

        static DataElement Load(string strPath)
        {
            var oDoc = new DataElement();
            oDoc.LoadFromFile(strPath);
            return oDoc;
        }

        [Fact]
        public void LoadFromFileChecksTheDtd()
        {
            // The second Item has no text, which #PCDATA allows.
            var oDoc = Load(Write("good.xml", "<Catalog><Item Id=\"a\">first</Item><Item Id=\"b\"/></Catalog>"));
            Assert.Equal("Catalog", oDoc.GetElementName());
            Assert.Equal("first", oDoc.FindChildElementByAttribute("Item", "Id", "a").ElementText);

            // An element that the DTD does not declare, and an Item without its required Id.
            Assert.ThrowsAny<XmlException>(() => Load(Write("bad1.xml", "<Catalog><Other/></Catalog>")));
            Assert.ThrowsAny<XmlException>(() => Load(Write("bad2.xml", "<Catalog><Item/></Catalog>")));

            // Without validation the same file loads, and the DTD is not even read.
            File.Delete(Path.Combine(m_strDir, "catalog.dtd"));
            // Deleting the DTD before this load means that any attempt to read it would fail the
            // load.
            var oLoose = new DataElement();
            oLoose.LoadFromFile(Path.Combine(m_strDir, "bad1.xml"), ValidationType.None);
            Assert.NotNull(oLoose.FindChildElementByName("Other"));
        }

        [Fact]
        public void FindCreateEditSaveRoundTrip()
        {
            // Count starts at 3, so adding one gives 4. Reading it back with GetIntAttribute shows
            // that the long and int views of the same attribute text agree.
            string strPath = Write("catalog.xml", "<Catalog><Item Id=\"a\" Count=\"3\">first</Item></Catalog>");
            var oDoc = Load(strPath);

            DataElement oItem = oDoc.FindChildElementByName("Item");
            oItem.SetLongAttribute("Count", oItem.GetLongAttribute("Count") + 1);
            oItem.ElementText = "changed";
            // The new Item gets its Id before Save because the reload validates, and the DTD
            // requires Id.
            DataElement oNew = oDoc.CreateChildElement("Item");
            oNew.SetStringAttribute("Id", "b");
            oNew.SetBooleanAttribute("Done", true);
            // Saving to the path that was loaded overwrites the original file.
            oDoc.Save(strPath);

            var oReread = Load(strPath);
            Assert.Equal(4, oReread.FindChildElementByAttribute("Item", "Id", "a").GetIntAttribute("Count"));
            Assert.Equal("changed", oReread.FindChildElementByAttribute("Item", "Id", "a").ElementText);
            Assert.True(oReread.FindChildElementByAttribute("Item", "Id", "b").GetBooleanAttribute("Done"));
            // The plural search returns an enumerator, so the matches are counted by MoveNext. The
            // two expected are the original Item and the new one.
            var oItems = oReread.FindChildElementsByName("Item");
            int nCount = 0;
            while (oItems.MoveNext()) nCount++;
            Assert.Equal(2, nCount);
        }

        [Fact]
        public void FindByAttributeValueWithAnApostrophe()
        {
            // One value holds an apostrophe, and another holds both an apostrophe and a double
            // quote, written as &quot; in the XML. The lookups must therefore match values
            // containing either quote character.
            var oDoc = Load(Write("names.xml", "<Catalog><Item Id=\"Smith\">Ann</Item><Item Id=\"O'Brien\">Pat</Item>" +
                "<Item Id=\"O'Brien\">Kim</Item><Item Id=\"5'10&quot;\">tall</Item></Catalog>"));
            // Two Items share O'Brien, and the single lookup is expected to return the first one
            // in document order, Pat.
            Assert.Equal("Pat", oDoc.FindChildElementByAttribute("Item", "Id", "O'Brien").ElementText);
            // The C# literal is the decoded attribute value, with a real double quote where the
            // XML has &quot;.
            Assert.Equal("tall", oDoc.FindChildElementByAttribute("Item", "Id", "5'10\"").ElementText);
            var oItems = oDoc.FindChildElementsByAttribute("Item", "Id", "O'Brien");
            int nCount = 0;
            while (oItems.MoveNext()) nCount++;
            Assert.Equal(2, nCount);
        }

        [Fact]
        public void CopyAndCloneAChildOfAValidatedDocument()
        {
            var oDoc = Load(Write("copy.xml", "<Catalog><Item Id=\"a\">first</Item><Item Id=\"b\" Count=\"2\">second</Item></Catalog>"));
            // The copy of a child is expected to keep its name, its attributes and its text.
            DataElement oCopy = oDoc.FindChildElementByAttribute("Item", "Id", "b").CopyElement();
            Assert.Equal("Item", oCopy.GetElementName());
            Assert.Equal(2, oCopy.GetIntAttribute("Count"));
            Assert.Equal("second", oCopy.ElementText);
            // Clone returns object, so a cast is needed to reach ElementText.
            var oClone = (DataElement)oDoc.FindChildElementByAttribute("Item", "Id", "a").Clone();
            Assert.Equal("first", oClone.ElementText);
            // Copying the root works as well and keeps the root's name.
            Assert.Equal("Catalog", oDoc.CopyElement().GetElementName());
        }

        [Fact]
        public void MissingRequiredChildThrowsWithItsName()
        {
            // Built with only a root name, so the document has no children and no file behind it.
            var oDoc = new DataElement("Catalog");
            // By default a missing child gives null rather than an exception.
            Assert.Null(oDoc.FindChildElementByName("Item"));
            Assert.Null(oDoc.FindChildElementByAttribute("Item", "Id", "a"));
            // Passing true turns a missing child into ChildNotFoundException, whose message names
            // the child that was sought.
            var oExc = Assert.Throws<ChildNotFoundException>(() => oDoc.FindChildElementByName("Item", true));
            Assert.Contains("Item", oExc.Message);
            // The plural search throws as well when passed true, even though it returns an
            // enumerator.
            Assert.Throws<ChildNotFoundException>(() => oDoc.FindChildElementsByName("Item", true));
            // The single search is expected to return an object whose IsNull is true, not a null
            // reference.
            Assert.True(oDoc.FindSingleChildElementByName("Item").IsNull());
        }

        [Fact]
        public void SaveWaitsWhileTheFileIsHeldElsewhere()
        {
            string strPath = Write("held.xml", "<Catalog/>");
            var oDoc = Load(strPath);
            oDoc.CreateChildElement("Item").SetStringAttribute("Id", "x");

            // FileShare.None locks the file exclusively, so Save cannot open it until this stream
            // is disposed.
            var oHold = new FileStream(strPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            // The timer fires once, after 600 ms, because its period is Infinite, and releases the
            // lock while Save is still waiting.
            var oRelease = new Timer(_ => oHold.Dispose(), null, 600, Timeout.Infinite);
            // Save runs on a pool thread. The 10-second bound makes a Save that never gets through
            // fail the test instead of hanging it.
            Assert.True(Task.Run(() => oDoc.Save(strPath)).Wait(10000), "Save did not finish");
            oRelease.Dispose();

            // The reread shows that the delayed Save did write the new Item.
            var oReread = Load(strPath);
            Assert.NotNull(oReread.FindChildElementByAttribute("Item", "Id", "x"));

            // A folder that does not exist is no contention: the error comes at once.
            var oStart = DateTime.Now;
            // ThrowsAny accepts subclasses, so DirectoryNotFoundException counts as an IOException
            // here.
            Assert.ThrowsAny<IOException>(() => oDoc.Save(Path.Combine(m_strDir, "nofolder", "x.xml")));
            Assert.True(DateTime.Now - oStart < TimeSpan.FromSeconds(2));
        }
    }
}
