/*
 * Tracks test progress from Idle through Testing to TestCompleted; Idle is the default 0.
 */
namespace TestEngine
{
    public enum TestStatus
    {
        Idle,
        Testing,
        TestCompleted
    }
}
