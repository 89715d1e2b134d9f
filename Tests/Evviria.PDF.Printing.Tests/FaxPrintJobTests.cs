/*
 * Faxes the sample document and reads the record file that the fax output writes into the test
 * folder. The tests check that the options and the optional cover page arrive, that the job id
 * seen during faxing is the fax id while JobId reads 0 afterwards, and that the page images exist.
 * They also check that a printer without fax support and an empty number are refused, and that
 * freeing the native option buffers clears them and can be repeated.
 */
using System.IO;
using System.Linq;
using System.Reflection;
using Evviria.PDF.Printing;
using Xunit;

namespace Evviria.PDF.Printing.Tests
{
    /// <summary>
    /// Faxes DocumentA.pdf through the stand-in fax service, which writes a record of
    /// "field: value" lines and the page image names.
    /// </summary>
    public class FaxPrintJobTests : OutputFolderTest
    {
        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void FaxesThePagesWithTheOptionsAndCoverPage(bool withCoverPage)
        {
            int jobIdWhileFaxing = -1;
            using (FaxPrintJob job = new FaxPrintJob("Evviria Fax", "555 0100", Pdf))
            {
                job.FaxOptions.RecipientName = "Ann";
                job.FaxOptions.SenderName = "Sam";
                job.FaxOptions.SenderCompany = "Evviria";
                job.FaxOptions.SenderDept = "Sales";
                job.FaxOptions.SenderBillingCode = "B-42";
                if (withCoverPage)
                {
                    // Every cover page property gets its own name as its value.
                    job.FaxOptions.CoverPage = new NamedFaxCoverPage("Standard");
                    // Each property is given its own name as its value, so the check below can
                    // match every recorded key to its value without listing them. This works only
                    // while every public property of FaxCoverPage accepts a string.
                    foreach (PropertyInfo property in typeof(FaxCoverPage).GetProperties())
                    {
                        property.SetValue(job.FaxOptions.CoverPage, property.Name);
                    }
                }
                // Updated fires while the job is running, so this captures the id in use then.
                // After Print returns, JobId reads 0, as asserted next.
                job.Updated += (s, e) => jobIdWhileFaxing = job.JobId;
                job.Print();
                Assert.Equal(0, job.JobId);
            }
            string[] record = File.ReadAllLines(Path.Combine(Folder, "Evviria Fax - Document A - fax.txt"));
            Assert.Contains("faxId: " + jobIdWhileFaxing, record);
            // Skip(2) passes over the first two record lines. The next seven must be the recipient
            // and sender fields in this order, with the unset tsid left empty.
            Assert.Equal(new[] { "recipientName: Ann", "recipientNumber: 555 0100", "tsid: ", "senderName: Sam", "senderCompany: Evviria", "senderDept: Sales", "senderBillingCode: B-42" }, record.Skip(2).Take(7));
            string[] coverPage = record.Where(line => line.StartsWith("coverPage.")).ToArray();
            // There are 25 lines: one pageName line plus 24 others, one for each remaining cover
            // page field.
            Assert.Equal(withCoverPage ? 25 : 0, coverPage.Length);
            if (withCoverPage)
            {
                Assert.Equal("coverPage.pageName: Standard", coverPage[0]);
                // Substring(10, ...) drops the 10-character "coverPage." prefix. For example,
                // "coverPage.note: Note" gives key "note" and value "note" once both are
                // lowercased.
                Assert.All(coverPage.Skip(1), line => Assert.Equal(line.Substring(10, line.IndexOf(':') - 10).ToLower(), line.Substring(line.IndexOf(": ") + 2).ToLower()));
            }
            string[] pages = record.Where(line => line.StartsWith("page: ")).Select(line => line.Substring(6)).ToArray();
            // The sample document has two pages, so there are two page image lines, and each named
            // file must exist in the folder.
            Assert.Equal(2, pages.Length);
            Assert.All(pages, page => Assert.True(File.Exists(Path.Combine(Folder, page))));
        }

        [Fact]
        public void RefusesAPrinterThatCannotFax()
        {
            Assert.Equal("This printer (Evviria Letter) does not support faxing.", Assert.Throws<PrintingException>(() => new FaxPrintJob("Evviria Letter", "555 0100", Pdf)).Message);
        }

        [Theory]
        [InlineData(null)]
        [InlineData("")]
        public void RefusesAnEmptyRecipientNumber(string number)
        {
            Assert.Throws<PrintingException>(() => new FaxPrintJob("Evviria Fax", number, Pdf));
            using (FaxPrintJob job = new FaxPrintJob("Evviria Fax", "555 0100"))
            {
                // A refused assignment must leave the earlier number in place, as the next
                // assertion checks.
                Assert.Throws<PrintingException>(() => job.FaxOptions.RecipientNumber = number);
                Assert.Equal("555 0100", job.FaxOptions.RecipientNumber);
            }
        }

        [Fact]
        public unsafe void FreesTheNativeBuffersOnce()
        {
            using (FaxPrintJob job = new FaxPrintJob("Evviria Fax", "555 0100"))
            {
                FaxCoverPage coverPage = new NamedFaxCoverPage("Standard") { Note = "N", Subject = "S" };
                _FaxOptions options = new _FaxOptions();
                _FaxCoverPageInfo info = new _FaxCoverPageInfo();
                job.FaxOptions.GetFaxOptions(&options);
                coverPage.SetCoverPageName(&info);
                coverPage.GetFaxCoverPageInfo(&info);
                // Non-zero fields show that native buffers were allocated for the name, the note
                // and the number.
                Assert.True(info.pageName != 0 && info.note != 0 && options.recipientNumber != 0);
                // The second pass frees structs that were already cleared. Both passes must leave
                // them equal to default, so freeing resets the fields and accepts zeroed ones.
                for (int free = 0; free < 2; free++)
                {
                    job.FaxOptions.FreeFaxOptions(&options);
                    coverPage.FreeFaxCoverPageInfo(&info);
                    Assert.Equal(default(_FaxOptions), options);
                    Assert.Equal(default(_FaxCoverPageInfo), info);
                }
            }
        }
    }
}
