' Stand-in for the host's business layer (TORTERIO.BLL).
