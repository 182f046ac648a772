/*
 * Wraps another style service and keeps one style object per requested type, so repeated requests
 * get the same instance instead of loading again. Both creation paths check the dictionary first,
 * then delegate to the wrapped service and store the result. Saving passes straight through.
 * ClearCache drops every stored object, so the next request reloads.
 */
using System;
using System.Collections.Generic;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.Services.Style
{
    public class CachedStyleService : IStyleService
    {
        private readonly IStyleService m_StyleService;

        /// <summary>
        /// Keyed by the requested Type. A hit returns the stored object itself, so changes one
        /// caller makes to it are seen by later callers until ClearCache runs.
        /// </summary>
        private readonly Dictionary<Type, object> cache = new Dictionary<Type, object>();

        public CachedStyleService(IStyleService styleService)
        {
            if (styleService == null)
            {
                throw new ArgumentNullException("styleService");
            }

            m_StyleService = styleService;
        }

        public void SetXMLOverride(string xml)
        {
        }

        public T CreateStyle<T>() where T : IStyle, new()
        {
            if (CacheContains(typeof(T)))
            {
                return (T) GetCached(typeof (T));
            }

            var newStyle = m_StyleService.CreateStyle<T>();
            Cache(typeof (T), newStyle);

            return newStyle;
        }

        public object CreateStyle(Type styleType)
        {
            if (CacheContains(styleType))
            {
                return GetCached(styleType);
            }
            
            var newStyle = m_StyleService.CreateStyle(styleType);
            // The generic and non-generic overloads share this dictionary, so an object cached by
            // one overload is returned by the other for the same type.
            Cache(styleType, newStyle);

            return newStyle;
        }

        public void SaveStyle(IStyle style)
        {
            m_StyleService.SaveStyle(style);
        }

        public void ClearCache()
        {
            cache.Clear();
        }

        private bool CacheContains(Type styleType)
        {
            return cache.ContainsKey(styleType);
        }

        private object GetCached(Type styleType)
        {
            return cache[styleType];
        }

        private void Cache(Type styleType, object styleObject)
        {
            cache.Add(styleType, styleObject);
        }
    }
}
