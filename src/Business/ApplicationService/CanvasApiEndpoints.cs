/*
 * Holds relative Canvas REST API path fragments for users, courses and enrollments as string
 * constants; COURSE_BASE and COURSE_UPDATE hold the same path.
 */
namespace Business.ApplicationService
{
    public class CanvasApiEndpoints
    {
        public const string USER_CREATE = "api/v1/accounts/self/users";
        public const string COURSE_CREATE_BASE = "api/v1/accounts/";
        public const string COURSE_CREATE = "courses";
        public const string COURSE_BASE = "api/v1/courses/";
        public const string COURSE_ENROLLMENT = "enrollments";
        public const string COURSE_UPDATE = "api/v1/courses/";


    }
}
