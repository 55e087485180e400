/*
 * Helpers for ASP.NET pages built on DevExpress controls. They show exception text in grids and
 * labels, read date editors as formatted strings or DateTime values, and bind DataTables to combos
 * and grids. They also join selected grid keys into a comma list, build checkbox HTML, switch a
 * password span through a hidden-field flag, and send a file or memory stream to the HTTP response
 * as a download. The methods share no state; some overloads delegate to others.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web;
using QuaroRel;
using DevExpress.Web.ASPxGridView;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using DevExpress.Web.ASPxEditors;
using Microsoft.VisualBasic;

namespace FlWeb
{
    public static class UtilDevex
    {

        /// <summary>
        /// Puts the message in the text the grid shows when it has no data rows.
        /// </summary>
        public static void ShowEx(ref ASPxGridView inGrid, string aMsg)
        {
            inGrid.SettingsText.EmptyDataRow = aMsg;
        }

        /// <summary>
        /// Converts the exception to text with UtilCommon.GetExMessage and passes it to the grid
        /// overload above.
        /// </summary>
        public static void ShowEx(this ASPxGridView inGrid, Exception ex)
        {
            ShowEx(ref inGrid, UtilCommon.GetExMessage(ex));
        }

        public static void ShowEx(this Label inLabel, Exception ex, string inPrefix)
        {
            inLabel.Text = inPrefix + UtilCommon.GetExMessage(ex);
        }

        public static void ShowEx(ref Label aLabel, Exception ex)
        {
            aLabel.Text = "Error: " + UtilCommon.GetExMessage(ex);
        }

        public static void ClearText(ref Label aLabel)
        {
            aLabel.Text = "";
        }

        public static string ChkBoxesHtmlList(DataTable inTotalDT, string inTextCol, string inValueCol, DataTable inSelectDT, string inSelectValueCol)
        {
            string lHTML;
            string lChk;
            string lHTMLAll = @"";

            foreach (DataRow dr in inTotalDT.Rows)
            {
                // Builds a filter such as "id = 5" from this row's value. Any matching row in
                // inSelectDT marks the box as checked.
                if (inSelectDT.Select(inSelectValueCol + " = " + dr[inValueCol]).Length > 0)
                    lChk = "checked";
                else
                    lChk = "";

                // Every box uses the name chkboxes, so a posted form returns all checked values
                // under one name. Both value and text are HTML-encoded.
                lHTML = "<input type='checkbox' name='chkboxes' value=\"" + HttpUtility.HtmlEncode(Convert.ToString(dr[inValueCol])) + "\" " + lChk + " >" + HttpUtility.HtmlEncode(Convert.ToString(dr[inTextCol])) + "<br>";

                lHTMLAll = lHTMLAll + lHTML;
            }

            // An empty source table yields an empty string.
            return lHTMLAll;
        }

        public static string GetDateString(DevExpress.Web.ASPxEditors.ASPxDateEdit inDateEdit)
        {
            string s = "";
            // Blank text yields "" instead of reading the control's Date.
            if (inDateEdit.Text.Trim() != "")
                s = inDateEdit.Date.ToString("dd/MM/yyyy");
            return s;
        }

        /// <summary>
        /// date - at 00:00:00
        /// </summary>
        public static DateTime GetDate(this DevExpress.Web.ASPxEditors.ASPxDateEdit inDateEdit)
        {
            DateTime lTime;

            // DateTime.MinValue stands for no date, so callers must test for it.
            if (inDateEdit.Text.Trim() != "")
                lTime = inDateEdit.Date;
            else
                lTime = DateTime.MinValue;

            return lTime;
        }

        public static DateTime GetDateDayEnd(this DevExpress.Web.ASPxEditors.ASPxDateEdit inDateEdit)
        {
            DateTime lTime;

            if (inDateEdit.Text.Trim() != "")
                lTime = new DateTime(inDateEdit.Date.Year, inDateEdit.Date.Month, inDateEdit.Date.Day, 23, 59, 59);
            else
                lTime = DateTime.MinValue;

            return lTime;
        }

        public static string GetDateStringSQLite(DevExpress.Web.ASPxEditors.ASPxDateEdit inDateEdit)
        {
            string sqlDate = "";
            if (inDateEdit.Text.Trim() != "")
                sqlDate = inDateEdit.Date.ToString("yyyy-MM-dd");
            return sqlDate;
        }

        /// <summary>
        /// Optional - select the '(select)'
        /// </summary>
        public static void FixBlankCombo(ASPxComboBox inCombo)
        {
            // A null value also converts to "", so a combo with no value is reset to its first
            // item.
            if (Convert.ToString(inCombo.Value) == "")
                inCombo.SelectedIndex = 0;
        }

        #region Password Span

        public static void DisplayPasswordSpan(bool inShow, HtmlGenericControl inSpan, HiddenField inFlag)
        {
            // The hidden field keeps "1" while the span is shown and "" while hidden, so the state
            // can be read on the next postback.
            if (inShow == true)
            {
                inSpan.Visible = true;
                inFlag.Value = "1";
            }
            else
            {
                inSpan.Visible = false;
                inFlag.Value = "";
            }
        }

        public static void TogglePasswordSpan(HtmlGenericControl inSpan, HiddenField inFlag)
        {
            // Any flag value other than "1" counts as hidden, so the toggle shows the span.
            if (inFlag.Value == "1")
                DisplayPasswordSpan(false, inSpan, inFlag);
            else
                DisplayPasswordSpan(true, inSpan, inFlag);
        }

        #endregion

        public static void PopulateCombo(ASPxComboBox inCombobox, DataTable inDT, string inText, string inValue)
        {
            // Source and field names must be set before DataBind for the items to bind.
            inCombobox.DataSource = inDT;
            inCombobox.TextField = inText;
            inCombobox.ValueField = inValue;
            inCombobox.DataBind();
        }

        public static void PopulateGridView(this ASPxGridView inGridView, DataTable inDT, string inKey)
        {
            inGridView.DataSource = inDT;
            inGridView.KeyFieldName = inKey;
            inGridView.DataBind();
        }

        /// <summary>
        /// Selected Keys from grid - oid
        /// </summary>
        public static string GetGridSelectedKeyStr(this ASPxGridView inGridView)
        {
            // Uses the "oid" column and leaves the values unquoted.
            return GetGridSelectedKeyStr(inGridView, "oid", false);
        }

        public static string GetGridSelectedKeyStr(this ASPxGridView inGridView, string inKey, bool inQuoted = false)
        {
            // Returns one value per selected row. For example, selected keys 3 and 8 give "3,8",
            // and with no selection the result is "".
            List<object> data = inGridView.GetSelectedFieldValues(new string[] { inKey });
            List<string> l = new List<string>();

            foreach (var item in data)
            {
                if (inQuoted)
                    l.Add(UtilCommon.Quoted(item.ToString()));
                else
                    l.Add(item.ToString());
            }

            return String.Join(",", l.ToArray());
        }

        public static void StreamFile(string inPath, System.Web.HttpResponse inResponse)
        {
            System.IO.FileStream FileDocument;
            System.IO.BinaryReader anwModCal;
            long lnFileLength;
            byte[] bytFile;
            string sFileName;

            // An empty path or a missing file writes a plain message instead of a download.
            if (!string.IsNullOrEmpty(inPath))
            {
                if (System.IO.File.Exists(inPath))
                {
                    System.IO.FileInfo fi = new System.IO.FileInfo(inPath);
                    sFileName = fi.Name;

                    // Clearing removes page output already buffered, so the response carries only
                    // the file bytes.
                    inResponse.Clear();
                    inResponse.ContentType = "file";
                    inResponse.AddHeader("content-disposition", "attachment;filename=" + sFileName);
                    inResponse.Charset = "";
                    
                    FileDocument = System.IO.File.OpenRead(inPath);

                    lnFileLength = fi.Length;
                    anwModCal = new System.IO.BinaryReader(FileDocument);
                    // Reads the whole file into memory. The checked cast throws OverflowException
                    // for files longer than int.MaxValue bytes.
                    bytFile = anwModCal.ReadBytes(checked((int)lnFileLength));
                    anwModCal.Close();
                    FileDocument.Close();


                    inResponse.BinaryWrite(bytFile);

                    // Ending the response stops the page from rendering anything after the file.
                    inResponse.End();

                }
                else
                {
                    inResponse.Write("Document not found - " + inPath);
                }
            }
            else
            {
                inResponse.Write("Document name is empty");
            }
        }

        public static void StreamFile(System.IO.MemoryStream inStream, string inFileName, System.Web.HttpResponse inResponse)
        {
            if (!string.IsNullOrEmpty(inFileName))
            {
                if (inStream != null)
                {
                    // ToArray copies the stream's whole contents whatever its Position, so the
                    // caller need not rewind it.
                    byte[] bytes = inStream.ToArray();
                    
                    inResponse.Clear();
                    inResponse.ContentType = "file";
                    inResponse.AddHeader("content-disposition", "attachment;filename=" + inFileName);
                    inResponse.Charset = "";
                    inResponse.AddHeader("Content-Length", bytes.Length.ToString());

                    inStream.Flush();
                    // The bytes are already copied, so the stream can be closed here. The caller
                    // must not use it afterwards.
                    inStream.Close();

                    inResponse.BinaryWrite(bytes);

                    inResponse.Flush();
                    // Flushes and then closes the connection rather than calling End, so code
                    // after this call still runs.
                    inResponse.Close();

                }
                else
                {
                    inResponse.Write("Document not found");
                }
            }
            else
            {
                inResponse.Write("Document name is empty");
            }
        }
    }

}
