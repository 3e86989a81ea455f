/*
 * Wraps one UNO connection to an office suite and tracks a single active text document for the
 * pipe steps. The constructor bootstraps a component context and gets the desktop service from its
 * service manager, keeping it both as XDesktop and as the component loader. Opening searches the
 * desktop's open components by file name first and loads from disk only when none matches.
 * Creating, saving, closing and terminating all act on activeComponent and activeDocument, so a
 * document must be opened or created before those calls.
 */
using System;
using System.IO;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.text;
using unoidl.com.sun.star.util;

public sealed class OfficeSession
{
    public XDesktop desktop;
    public XComponent activeComponent;
    public XTextDocument activeDocument;
    public XComponentLoader componentLoader;
    public unoidl.com.sun.star.uno.XComponentContext componentContext;
    public XMultiServiceFactory serviceFactory;


    public string documentPath;
    private FileInfo fileInfo;


    public OfficeSession()
    {
        this.serviceFactory = CreateService();
        this.desktop = (XDesktop)this.serviceFactory.createInstance("com.sun.star.frame.Desktop");
        this.componentLoader = (XComponentLoader)serviceFactory.createInstance("com.sun.star.frame.Desktop");
    }

    private XMultiServiceFactory CreateService()
    {
        this.componentContext = uno.util.Bootstrap.bootstrap();
        return (XMultiServiceFactory)this.componentContext.getServiceManager();
    }



    private unoidl.com.sun.star.container.XEnumeration GetEnumerationComponents()
    {
        desktop.getComponents();
        return desktop.getComponents().createEnumeration();
    }


    public bool FindOpenDocument(string title)
    {
        unoidl.com.sun.star.container.XEnumeration enumerate = GetEnumerationComponents();
        XComponent component;
        string documentName;
        XTextDocument doc;

        // Each open component is tried in turn. Components that are not text documents fail the
        // casts and are skipped by the empty catch.
        while(enumerate != null && enumerate.hasMoreElements())
        {
            try
            {
                component = (XComponent)enumerate.nextElement().Value;
                doc = (XTextDocument)component;
                documentName = Uri.UnescapeDataString(((XModel)component).getURL().Replace("file:///",""));

                if(!string.IsNullOrWhiteSpace(documentName))
                {
                    fileInfo = new FileInfo(documentName);

                    if(fileInfo.Name.ToLower() == title.ToLower())
                    {
                        this.activeComponent    = component;
                        this.activeDocument     = doc;
                        return true;
                    }

                }
            }
            catch (Exception)
            {
            }
        }
        return false;

    }

    /// <summary>
    /// Matching is by file name alone, so any open document with the same name, from any folder,
    /// becomes active.
    /// </summary>
    public void OpenFile(string parameter)
    {
        fileInfo = new FileInfo(parameter);
        if(!FindOpenDocument(fileInfo.Name))
        {
            parameter = "file:///" + parameter.Replace(Path.DirectorySeparatorChar, '/');
            PropertyValue[] propertyValues = new PropertyValue[1];

            propertyValues[0] = new PropertyValue();
            propertyValues[0].Value = new uno.Any("private:factory/swriter");
            this.activeComponent = componentLoader.loadComponentFromURL(parameter, "_blank", 0, propertyValues);
            this.activeDocument = (XTextDocument)this.activeComponent;
        }

    }


    public void CreateNewDocument()
    {
        string url = "private:factory/swriter";
        PropertyValue[] propertyValues = new PropertyValue[1];

        propertyValues[0] = new PropertyValue();
        propertyValues[0].Value = new uno.Any(true);
        propertyValues[0].Name = "Hidden";
        // The Hidden property opens the empty Writer document without a visible window.
        this.activeComponent = componentLoader.loadComponentFromURL(url, "_blank", 0, propertyValues);
        this.activeDocument = (XTextDocument)this.activeComponent;

    }

    public void OpenDocument(string parameter, bool createNew)
    {
        // A new document is made only when the path is blank and createNew is true. A blank path
        // with createNew false still goes to OpenFile.
        if(string.IsNullOrWhiteSpace(parameter) & createNew)
        {
            CreateNewDocument();
            return;
        }

        OpenFile(parameter);

    }

    public void SaveDocument(string parameter, string pathfilename)
    {

        try
        {
            if(!string.IsNullOrWhiteSpace(pathfilename))
            {
                pathfilename = "file:///" + pathfilename.Replace(Path.DirectorySeparatorChar, '/');
            }
            else
            {
                // With no target path the document is saved over its own URL, which is already in
                // file URL form.
                pathfilename = ((XModel)this.activeComponent).getURL().Replace(Path.DirectorySeparatorChar, '/');
            }

            PropertyValue[] propertyValues = new PropertyValue[1];
            propertyValues[0] = new PropertyValue();
            propertyValues[0].Name = "FilterName";

            // Only "pdf" exports through storeToURL, which writes a copy and keeps the document
            // tied to its current location. Anything else uses storeAsURL in Writer format, which
            // rebinds the document to the new URL.
            if(parameter == "pdf")
            {
                propertyValues[0].Value = new uno.Any("writer_pdf_Export");
                ((XStorable)this.activeComponent).storeToURL(pathfilename, propertyValues);
            }
            else
            {
                propertyValues[0].Value = new uno.Any("swriter");
                ((XStorable)this.activeComponent).storeAsURL(pathfilename, propertyValues);
            }


        }
        catch (System.Exception ex)
        {
            // Any failure is rethrown as a plain Exception carrying the full original text, which
            // the calling step appends to its Log.
            throw new System.Exception("Fallo en la generación del documento.\n" + ex.ToString());
        }


    }

    public void CloseDocument()
    {
        try
        {
            ((XCloseable)this.activeDocument).close(false);
        }
        catch (unoidl.com.sun.star.uno.Exception ex)
        {
            throw ex;
        }
    }


    public void TerminateOffice()
    {
        try
        {
            activeComponent = null;
            ((XDesktop)this.componentLoader).terminate();
        }
        catch (unoidl.com.sun.star.uno.Exception ex)
        {
            throw new System.Exception("Fallo al tratar de cerrar la aplicación.\n" + ex.Message);
        }
    }

}
