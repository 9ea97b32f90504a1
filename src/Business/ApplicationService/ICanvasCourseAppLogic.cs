/*
 * Contract producing an ApiAppDto for a CanvasCourseCreate request.
 */
using EntityModels;

namespace Business.ApplicationService
{
    public interface ICanvasCourseAppLogic
    { 
        ApiAppDto<CanvasCourseCreate> CreateFactory(CanvasApiDto<CanvasCourseCreate> canvasApiDto); 
    }
}
