' Stand-in for the host's project and document structure (TORTERIO.XMLStructure).
