Substituto do servidor do jogo: dados de exemplo para o launcher.<BR>
{
 "novidades": [
  {
   "type": "Notícia",
   "isNew": "1",
   "name": "Nova temporada de batalhas começou",
   "data": "14/12/2026",
   "link": "https://www.gameserver.example/noticias/3"
  },
  {
   "type": "Evento",
   "isNew": "0",
   "name": "Evento de fim de ano",
   "data": "10/12/2026",
   "link": "https://www.gameserver.example/noticias/2"
  },
  {
   "type": "Manutenção",
   "isNew": "0",
   "name": "Manutenção programada",
   "data": "02/12/2026",
   "link": "https://www.gameserver.example/noticias/1"
  }
 ],
 "UltimosKill": [
  {
   "killer": "Guerreiro",
   "guildKillerImg": "",
   "guildKillerLink": "",
   "killed": "João",
   "guildKilledImg": "",
   "guildKilledLink": "",
   "data": "14/12/2026 21:10"
  },
  {
   "killer": "Arqueira",
   "guildKillerImg": "",
   "guildKillerLink": "",
   "killed": "Mago",
   "guildKilledImg": "",
   "guildKilledLink": "",
   "data": "14/12/2026 20:55"
  }
 ],
 "top_semana": [
  {
   "nick": "Ângelo",
   "kills": "152"
  },
  {
   "nick": "Guerreiro",
   "kills": "98"
  },
  {
   "nick": "Arqueira",
   "kills": "75"
  }
 ],
 "tops_online": [
  {
   "nick": "Guerreiro",
   "kills": "12"
  },
  {
   "nick": "Sebastião",
   "kills": "9"
  }
 ],
 "status": {
  "server": [
   {
    "server_name": "Servidor Ação",
    "server_id": "1",
    "canal": [
     {
      "idcanal": "1",
      "nome": "Canal 1",
      "percentual": 75
     },
     {
      "idcanal": "2",
      "nome": "Canal 2",
      "percentual": 40
     },
     {
      "idcanal": "3",
      "nome": "Canal 3",
      "percentual": 5
     }
    ]
   },
   {
    "server_name": "Servidor Clássico",
    "server_id": "2",
    "canal": [
     {
      "idcanal": "1",
      "nome": "Canal 1",
      "percentual": 90
     },
     {
      "idcanal": "2",
      "nome": "Canal 2",
      "percentual": 20
     }
    ]
   }
  ]
 }
}
