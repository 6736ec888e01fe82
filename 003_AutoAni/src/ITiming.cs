/*
 * Requires implementers to expose a readable and writable long LastTime property.
 */
namespace AutoAni
{
    public interface ITiming
    {
        long LastTime { get; set; }
    }
}
