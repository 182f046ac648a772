/*
 * Declares an internal class with an empty constructor and no members.
 */
namespace Models
{
    class Charts
    {
        public Charts()
        {
            
           
        }

    }
}
