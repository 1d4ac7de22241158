/*
 * Extends the numeric up-down control with an address and a data type, and lets a user at Admin
 * level or above right-click it to edit the remarks and explanation stored for that address. The
 * mouse-down handler reads both texts from PLC.IO_db by Type and Addr and shows them in a
 * RemarksEditForm titled with the type and a hexadecimal address. On OK it passes the edited texts
 * to RemarksUpdate and then calls OnUpdateRemarks with this control.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace PLCAP
{
    using static Module1;

    public partial class PLCNumInput1 : NumericUpDown
    {
        /// <summary>
        /// Address of the word this control stands for; together with Type it keys the remarks
        /// lookup and appears in hexadecimal in the dialog title.
        /// </summary>
        public int Addr { get; set; }

        /// <summary>
        /// Selects both the PLC.IO_db lookup and the prefix and digit count used in the dialog
        /// title.
        /// </summary>
        public Data_Type Type { get; set; }

        /// <summary>
        /// Acts only on a right button press when PLC.User compares at or above User_Level.Admin;
        /// any other click, or a lower level, returns without reading anything.
        /// </summary>
        private void PLCNumInput1_MouseDown(object sender, MouseEventArgs e)
        {
            if ((PLC.User >= User_Level.Admin) && e.Button == MouseButtons.Right)
            {
                // The using block disposes the modal form when the handler leaves, whether the
                // dialog was accepted, cancelled or never shown.
                using (var frm = new RemarksEditForm())
                {
                    // Both fields are filled before the switch, so the dialog opens showing the
                    // current texts for this Type and Addr.
                    frm.Remarks = PLC.IO_db.Remarks(Type, Addr);
                    frm.Explain = PLC.IO_db.Explain(Type, Addr);

                    // Each listed Type sets only its own title prefix. A Type not listed here
                    // skips the dialog, and the texts read above are dropped.
                    switch (Type)
                    {
                        case Data_Type.WX:
                            // Strings.Format with X5 writes Addr as hexadecimal padded to five
                            // digits, so Addr 26 gives the title WX - 0001A 的備註.
                            frm.Text = "WX - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                // RemarksUpdate gets the edited texts first and OnUpdateRemarks
                                // follows, so the notification comes only after the update call
                                // returns; on cancel neither is called.
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.WY:
                            frm.Text = "WY - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.WR:
                            frm.Text = "WR - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.WHR:
                            frm.Text = "WHR - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.WS:
                            frm.Text = "WS - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.T_SV:
                            frm.Text = "T_SV - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.T_EV:
                            frm.Text = "T_EV - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.C_SV:
                            frm.Text = "C_SV - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.C_EV:
                            frm.Text = "C_EV - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.DT:
                            // DT uses X4 instead of X5, so the same Addr 26 shows as 001A, with
                            // four digits.
                            frm.Text = "DT - " + Strings.Format(Addr, "X4") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.WL:
                            frm.Text = "WL - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                        case Data_Type.LW:
                            // LW is the last handled type and keeps the same title, dialog and
                            // update order as the cases above.
                            frm.Text = "LW - " + Strings.Format(Addr, "X5") + " 的備註";
                            if (frm.ShowDialog() == DialogResult.OK)
                            {
                                RemarksUpdate(frm.Remarks, frm.Explain);
                                OnUpdateRemarks(this);
                            }
                            break;
                    }
                }
            }
        }
    }
}
