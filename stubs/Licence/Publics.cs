// Stand-in for the schedule programs' licence web service client (EJService with its EHeader) and
// the machine-code reader Methods.getInof, compiled into Publics. It calls no server, reads no
// machine code and always refuses: no check passes.
namespace Publics
{
    public class EHeader
    {
        public string UserName { get; set; }

        public string PassWord { get; set; }
    }

    public class EJService
    {
        public EHeader EHeaderValue { get; set; }

        /// <summary>The online check of a machine code: 0, refused.</summary>
        public int jmsxf(string sh)
        {
            return 0;
        }
    }

    public partial class Methods
    {
        /// <summary>
        /// Reads this machine's code for the licence service into EssInfo.sh. There is no licence
        /// runtime here, so no code is found and EssInfo.sh stays as it is.
        /// </summary>
        public static void getInof()
        {
        }
    }
}
