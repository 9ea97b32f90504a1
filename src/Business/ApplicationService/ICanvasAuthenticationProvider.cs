/*
 * Contract for obtaining a Canvas access token from request context.
 */
using EntityModels;

namespace Business.ApplicationService
{
    public interface ICanvasAuthenticationProvider
    {
        CanvasApiTokenDto Token(CanvasApiTokenDto canvasApiToken);
    }
}
