/*
 * Contract producing an ApiAppDto for a CanvasUserCreate request.
 */
using EntityModels;

namespace Business.ApplicationService
{
    public interface ICanvasUserAppLogic
    { 
        ApiAppDto<CanvasUserCreate> CreateFactory(CanvasApiDto<CanvasUserCreate> canvasApiDto); 
    }
}
