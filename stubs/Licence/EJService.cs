// Stand-in for BasePlate's licence web service client (serv.EJService with its EHeader), compiled
// into BasePlate. It calls no server and always refuses: the check grants nothing.
namespace BasePlate.serv
{
    public class EHeader
    {
        public string UserName { get; set; }

        public string PassWord { get; set; }
    }

    public class EJService
    {
        public EHeader EHeaderValue { get; set; }

        /// <summary>
        /// The online check for a machine code: no status and no key.
        /// </summary>
        public string[] gxjms_85(string sh)
        {
            return new string[] { "", "" };
        }
    }
}
