/*
 * Declares an empty class whose constructor performs no initialization.
 */
namespace AutoAni
{
    public class AnimationManager
    {
        public AnimationManager()
        {

        }
    }
}
