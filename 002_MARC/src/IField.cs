/*
 * Common read view over the leader and the field classes; only Value can be written through it.
 */
namespace MARC
{
    public interface IField
    {
        string Tag { get; }
        string Name { get; }
        bool Repeatable { get; }
        bool Fixed { get; }
        int Length { get; }
        string Value { get; set; }
    }
}
