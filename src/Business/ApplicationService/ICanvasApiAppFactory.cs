/*
 * Contract for resolving a tenant's Canvas token into an ApiAppDto.
 */
using EntityModels;

namespace Business.ApplicationService
{
    public interface ICanvasApiAppFactory<T>
    { 
        ApiAppDto<T> GetCanvasApiObj(CanvasApiDto<T> canvasApiDto);
    }
}
