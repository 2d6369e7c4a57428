/*
 * Contract with a single Start method that returns a bool.
 */
namespace rf21x_api_csharp
{
    interface Question
    {
        bool Start();
    }
}
