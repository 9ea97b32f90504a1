/*
 * Contract for sending an ApiAppDto's payload to Canvas and returning it.
 */
using EntityModels;

namespace Business.ApplicationService
{
    public interface ICanvasApiAppLogic<T>
    { 
        ApiAppDto<T> Create(ApiAppDto<T> apiAppDto); 
    }
}
