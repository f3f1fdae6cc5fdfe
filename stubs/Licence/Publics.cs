// Stand-in for the schedule programs' licence web service client (EJService with its EHeader),
// compiled into Publics. It calls no server and always refuses: no check passes.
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
}
