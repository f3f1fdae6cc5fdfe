/*
 * Declares an empty class whose only constructor does nothing.
 */
namespace Lorvinia {
    public class Class1 {
        public Class1() {
        }
    }
}
