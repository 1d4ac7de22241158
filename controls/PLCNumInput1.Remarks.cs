namespace PLCAP
{
    using static Module1;

    public partial class PLCNumInput1
    {
        public PLCNumInput1()
        {
            MouseDown += PLCNumInput1_MouseDown;
        }

        /// <summary>
        /// Saves the remark and explanation of this control's register into the IO table.
        /// </summary>
        private void RemarksUpdate(string remarks, string explain)
        {
            PLC.IO_db.Save(Type, Addr, remarks, explain);
        }
    }
}
