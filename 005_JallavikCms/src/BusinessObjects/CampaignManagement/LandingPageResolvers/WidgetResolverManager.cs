/*
 * Finds the dependency resolver for a widget by matching each resolver's WidgetTypeName against
 * the widget's control URL, and falls back to a GenericWidgetDependencyResolver built for that URL
 * when none matches. ResolverManagerAssemblyLoader supplies the IDependencyResolver types through
 * Utility.GetAllTypes. WidgetResolverManager caches that list in a static field shared by every
 * instance, and LoadTypes fills it once under a lock. GetResolverInstance calls LoadTypes, creates
 * an instance of each cached type in parallel and keeps a match. Load and activation failures are
 * rethrown as plain exceptions whose messages gather the inner messages.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.IO;
    using System.Reflection;
    using System.Text;
    using System.Threading.Tasks;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Interfaces.PageBuilder;
    using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;

    public class ResolverManagerAssemblyLoader : IResolverManagerAssemblyLoader
    {
        public List<System.Type> ResolverTypes()
        {
            return Utility.GetAllTypes<IDependencyResolver>();
        }
    }

    public class WidgetResolverManager : IWidgetResolverManager
    {
        /// <summary>
        /// Replaces the shared static list with an empty one, so the next LoadTypes reloads through
        /// the injected loader instead of keeping types cached by earlier instances.
        /// </summary>
        internal WidgetResolverManager(IResolverManagerAssemblyLoader loader)
        {
            this._assemblyloader = loader;
            _resolverList = new List<System.Type>();
        }

        public WidgetResolverManager()
        {
        }

        private static List<System.Type> _resolverList = new List<System.Type>();
        private static readonly object ResolverListLock = new object();
        private IResolverManagerAssemblyLoader _assemblyloader;

        private IResolverManagerAssemblyLoader Assemblyloader
        {
            get
            {
                // Creates the default loader on first use when none was injected (the
                // parameterless constructor), and keeps it for later calls.
                return this._assemblyloader ?? (this._assemblyloader = new ResolverManagerAssemblyLoader());
            }
        }

        public void LoadTypes()
        {
            // Double-checked locking: the outer check skips the lock once the cache is filled, and
            // the inner check stops a second waiting thread from loading again. If the loader
            // returns an empty list the count stays zero, so every call scans again.
            if (_resolverList.Count == 0)
            {
                lock (ResolverListLock)
                {
                    try
                    {
                        if (_resolverList.Count == 0)
                        {
                            // The list reference is swapped whole rather than filled in place.
                            _resolverList = this.Assemblyloader.ResolverTypes();
                        }
                    }
                    catch (ReflectionTypeLoadException rtlex)
                    {
                        // Builds one message from every loader exception, adding the fusion log
                        // for a missing file when one was recorded, with a blank line after each
                        // entry. The ReflectionTypeLoadException itself is not attached to the new
                        // exception.
                        StringBuilder sb = new StringBuilder();
                        foreach (System.Exception ex in rtlex.LoaderExceptions)
                        {
                            sb.AppendLine(ex.Message);
                            if (ex is FileNotFoundException)
                            {
                                FileNotFoundException exFileNotFound = ex as FileNotFoundException;
                                if (!string.IsNullOrEmpty(exFileNotFound.FusionLog))
                                {
                                    sb.AppendLine("Fusion Log:");
                                    sb.AppendLine(exFileNotFound.FusionLog);
                                }
                            }

                            sb.AppendLine();
                        }
                        throw new System.Exception(sb.ToString());
                    }
                }
            }
        }

        public IDependencyResolver GetResolverInstance(string widgetControlURL)
        {
            this.LoadTypes();

            // A concurrent stack is used because the loop bodies push from several threads at
            // once.
            ConcurrentStack<IDependencyResolver> resolver = new ConcurrentStack<IDependencyResolver>();

            try
            {
                // loopState.Stop only prevents new iterations from starting; bodies already
                // running still finish. If two types match, both can be pushed, and TryPop returns
                // whichever was pushed last.
                Parallel.ForEach(_resolverList, (type, loopState) =>
                {
                    try
                    {
                        // The exact generic type is skipped because it is built below with the
                        // URL. Subclasses such as the video resolvers are different types, so they
                        // are still created and compared.
                        if (type != typeof(GenericWidgetDependencyResolver))
                        {
                            // A type that does not cast to IDependencyResolver gives null and is
                            // skipped rather than failing.
                            IDependencyResolver thisResolver = System.Activator.CreateInstance(type) as IDependencyResolver;
                            if (thisResolver == null)
                            {
                                return;
                            }
                            else
                            {
                                if (thisResolver.WidgetTypeName != widgetControlURL)
                                {
                                    return;
                                }
                                else
                                {
                                    resolver.Push(thisResolver);
                                    loopState.Stop();
                                }
                            }
                        }
                    }
                    catch (System.Exception ex)
                    {
                        // Parallel.ForEach collects these wrapped exceptions into the
                        // AggregateException handled below.
                        throw new System.Exception("Could not activate dependencyresolver for type: " + type.FullName, ex);
                    }
                });
            }
            catch (AggregateException agex)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine("Widget resolvers could not be loaded:");
                foreach (System.Exception ex in agex.InnerExceptions)
                {
                    sb.AppendLine(ex.Message);
                    // Each wrapper thrown above carries the original activation failure as its
                    // inner exception, so that exception's full text is added to the message.
                    sb.AppendLine(ex.InnerException.ToString());
                    sb.AppendLine();
                }

                throw new System.Exception(sb.ToString());
            }

            IDependencyResolver resolvedResolver;
            // TryPop returns false when no type matched, and control falls through to the generic
            // fallback.
            if (resolver.TryPop(out resolvedResolver))
            {
                if (resolvedResolver != null)
                {
                    return resolvedResolver;
                }
            }

            IDependencyResolver genericResolver = new GenericWidgetDependencyResolver(widgetControlURL);
            return genericResolver;
        }
    }
}
