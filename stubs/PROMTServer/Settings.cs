// Stand-in for the PROMT XLIFF translation web service: its settings (directions, templates, word lists).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace PROMTServer
{
    public class DirectionSettings
    {
        public int Id;
        public string Name;
        public List<string> Templates = new List<string>();
        public Dictionary<string, string> Words = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    public class Settings
    {
        public List<DirectionSettings> Directions = new List<DirectionSettings>();

        public DirectionSettings Find(int id)
        {
            return Directions.FirstOrDefault(d => d.Id == id);
        }

        public static Settings Load(string path)
        {
            Settings settings = new Settings();
            foreach (XElement element in XDocument.Load(path).Root.Elements("direction"))
            {
                DirectionSettings direction = new DirectionSettings { Id = (int)element.Attribute("id"), Name = (string)element.Attribute("name") };
                direction.Templates.AddRange(element.Elements("template").Select(t => t.Value));
                foreach (XElement word in element.Elements("word"))
                {
                    direction.Words[(string)word.Attribute("source")] = (string)word.Attribute("target");
                }
                settings.Directions.Add(direction);
            }
            return settings;
        }
    }
}
